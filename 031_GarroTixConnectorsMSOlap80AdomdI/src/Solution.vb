' Keeps one solution of a project: a Solution element in the project's XML document, its
' connection names and three collections of query designers, editors and dashboards whose
' configurations are files in a folder named after the solution under the project location.
' Constructing with an element validates it, then InitialiseDocument creates default child
' elements or reads existing ones, turning an older Documents tree into Dashboards. The
' collections fill lazily from those child elements on first read. Register, UnRegister and Rename
' keep child element, collection and configuration file in step, saving the project file each
' time; the import functions and Clone build editors or whole solutions from files.
Imports GarroTix
Imports GarroTix.Orion
Imports GarroTix.Orion.Core
Imports GarroTix.Connectors.MSOlap80.ErrorInfo
Imports System.Xml
Imports GarroTix.CP3.Lib.Compatibility
Imports System.IO
Imports System.Text

''' <summary>
''' The solution has no file of its own: mvarItemFile is the project file, so every persisted change
''' to solution state is a save of the whole project document.
''' </summary>
Public Class Solution
    Inherits BaseObject

#Region "Class variables."

    ''' <summary>
    ''' Owning project; ProjectDocument, Client and the folder used for query files are all reached
    ''' through it.
    ''' </summary>
    Private mvarProject As Project

    ''' <summary>
    ''' Created empty by the constructor and filled by the matching property on its first read while
    ''' empty, so code that uses these fields directly sees only what has already been loaded or
    ''' registered.
    ''' </summary>
    Private mvarQueryDesigners As QueryDesigners
    Private mvarQueryEditors As QueryEditors
    Private mvarQueryDashboards As QueryDashBoards

    ''' <summary>
    ''' Mirror the name attribute of the Server, Database and Cube children; they start as empty
    ''' strings so the Trim and ToUpper calls made on them never meet Nothing.
    ''' </summary>
    Private mvarServerName As String
    Private mvarDatabaseName As String
    ''' <summary>
    ''' Set from the datasourceinfo child; unlike server, database and cube it is not required for
    ''' the solution to become valid.
    ''' </summary>
    Private mvarDataSourceInfo As String = ""
    Private mvarCubeName As String
    Private mvarDisplayName As String

    ''' <summary>
    ''' When True, InitialiseDocument leaves the connection names and their element references unset
    ''' and ChangeConnection does nothing. A new instance starts with False, so the flag only
    ''' affects initialisation run later through the SolutionElement setter.
    ''' </summary>
    Private mvarIsDynamicDocumentSolution As Boolean

    ''' <summary>
    ''' These references point into the project's XmlDocument, so changing an attribute on them and
    ''' then saving ProjectDocument is how the solution writes its state back.
    ''' </summary>
    Private mvarSolutionElement As XmlElement
    Private mvarServerElement As XmlElement
    Private mvarDataSourceInfoElement As XmlElement
    Private mvarDatabaseElement As XmlElement
    Private mvarCubeElement As XmlElement
    Private mvarDesignersElement As XmlElement
    Private mvarEditorsElement As XmlElement
    Private mvarDashboardsElement As XmlElement
    Private mvarPermissionsElement As XmlElement

    Private mvarEncoding As Encoding

#End Region

#Region "Class constructors"

    ''' <summary>
    ''' Builds an empty, not yet valid solution with no XML element; Clone uses this form, fills the
    ''' properties and then hands the instance to the project for registration.
    ''' </summary>
    Sub New(ByRef MyProject As Project)
        mvarObjectType = ObjectTypeEnum.Solution
        mvarProject = MyProject
        ' Location and file are copied from the project, so later changes to the project's values
        ' are not seen here.
        mvarItemLocation = MyProject.ItemLocation
        mvarItemFile = MyProject.ItemFile

        mvarServerName = ""
        mvarDatabaseName = ""
        mvarCubeName = ""

        mvarDisplayName = ""
        ' Each collection gets this solution as its parent.
        mvarQueryDesigners = New QueryDesigners(Me)
        mvarQueryEditors = New QueryEditors(Me)
        mvarQueryDashboards = New QueryDashBoards(Me)

    End Sub

    ''' <summary>
    ''' ValidateSolutionElement sets the item name and description as a side effect; when it fails,
    ''' no element is kept and the instance stays invalid with empty collections.
    ''' </summary>
    Sub New(ByRef MyProject As Project, ByVal MySolutionElement As XmlElement)
        Me.New(MyProject)
        If ValidateSolutionElement(MySolutionElement) Then
            mvarSolutionElement = MySolutionElement
            InitialiseDocument()
        End If

        ' Reading the three properties runs their lazy loaders, so the query configuration files
        ' are read at construction rather than on first use.
        Dim q As QueryDesigners = QueryDesigners
        Dim e As QueryEditors = QueryEditors
        Dim d As QueryDashBoards = QueryDashboards
    End Sub

#End Region

#Region "Class functions"

    ''' <summary>
    ''' Returns an empty string when no element has been assigned.
    ''' </summary>
    Public Function GetOuterXML() As String
        GetOuterXML = ""
        If mvarSolutionElement Is Nothing Then Exit Function
        GetOuterXML = mvarSolutionElement.OuterXml
    End Function

    ''' <summary>
    ''' Concatenates each designer's own XML in collection order and yields an empty string when
    ''' there are none; it reads the field, so it never triggers loading.
    ''' </summary>
    Public Function GetDesignersOuterXML() As String
        Dim i As Integer
        GetDesignersOuterXML = ""
        If Not mvarQueryDesigners Is Nothing Then
            If mvarQueryDesigners.Count > 0 Then
                For i = 0 To mvarQueryDesigners.Count - 1
                    GetDesignersOuterXML = GetDesignersOuterXML & mvarQueryDesigners(i).GetOuterXML
                Next
            End If
        End If
    End Function

    Public Function GetEditorsOuterXML() As String
        Dim i As Integer
        GetEditorsOuterXML = ""
        If Not mvarQueryEditors Is Nothing Then
            If mvarQueryEditors.Count > 0 Then
                For i = 0 To mvarQueryEditors.Count - 1
                    GetEditorsOuterXML = GetEditorsOuterXML & mvarQueryEditors(i).GetOuterXML
                Next
            End If
        End If
    End Function

    ''' <summary>
    ''' The result starts with the literal text QueryDesigner, then each loaded designer's XML, then
    ''' the Designers, Editors and Dashboards containers as far as they exist, in that order.
    ''' </summary>
    Public Function GetInnerXML() As String
        Dim i As Integer
        GetInnerXML = ""
        GetInnerXML = GetInnerXML & "QueryDesigner"
        If Not mvarQueryDesigners Is Nothing Then
            If mvarQueryDesigners.Count > 0 Then
                For i = 0 To mvarQueryDesigners.Count - 1
                    GetInnerXML = GetInnerXML & mvarQueryDesigners(i).GetOuterXML
                Next
            End If
        End If

        If Not mvarDesignersElement Is Nothing Then
            GetInnerXML = GetInnerXML & mvarDesignersElement.OuterXml
        End If

        If Not mvarEditorsElement Is Nothing Then
            GetInnerXML = GetInnerXML & mvarEditorsElement.OuterXml
        End If

        If Not mvarDashboardsElement Is Nothing Then
            GetInnerXML = GetInnerXML & mvarDashboardsElement.OuterXml
        End If

    End Function

    ''' <summary>
    ''' Accepts only an element named exactly Solution whose first attribute is name with a
    ''' non-blank value; description is read only when it is the second attribute. Name and
    ''' description are stored even when the check then fails, e.g. name set to two spaces with
    ''' description x stores both and returns False.
    ''' </summary>
    Private Function ValidateSolutionElement(ByVal MyNode As XmlElement) As Boolean

        If Not MyNode.Name = "Solution" Then Return False

        If MyNode.Attributes.Count <= 0 Then Return False
        ' Order matters: name first then description passes, while description first fails here
        ' even if a name attribute follows.
        If Not MyNode.Attributes(0).Name.Equals("name") Then Return False

        If MyNode.Attributes.Count > 1 Then
            If MyNode.Attributes(1).Name = "description" Then
                mvarItemDescription = MyNode.Attributes("description").Value
            End If
        End If

        mvarItemName = MyNode.Attributes("name").Value

        If mvarItemName.Trim.Equals("") Then Return False

        Return True
    End Function

    ''' <summary>
    ''' Either builds the default child elements for an empty Solution element or reads the existing
    ''' ones, then marks the solution valid once the required connection names are present. Any
    ''' exception is swallowed, leaving the solution invalid.
    ''' </summary>
    Private Sub InitialiseDocument()
        Try
            Dim mvarNode As XmlElement
            Dim mvarNodeName As String

            If mvarSolutionElement Is Nothing Then Exit Sub

            ' A Solution element with no children is new: the seven children are created without
            ' attributes, in a fixed order, and the project file is saved at once.
            If mvarSolutionElement.ChildNodes.Count <= 0 Then

                ' Without a project document nothing is created and the element stays empty.
                If Not ProjectDocument Is Nothing Then

                    mvarServerElement = ProjectDocument.CreateElement("Server")
                    mvarSolutionElement.AppendChild(mvarServerElement)

                    mvarDataSourceInfoElement = ProjectDocument.CreateElement("datasourceinfo")
                    mvarSolutionElement.AppendChild(mvarDataSourceInfoElement)

                    mvarDatabaseElement = ProjectDocument.CreateElement("Database")
                    mvarSolutionElement.AppendChild(mvarDatabaseElement)

                    mvarCubeElement = ProjectDocument.CreateElement("Cube")
                    mvarSolutionElement.AppendChild(mvarCubeElement)

                    mvarDesignersElement = ProjectDocument.CreateElement("Designers")
                    mvarSolutionElement.AppendChild(mvarDesignersElement)

                    mvarEditorsElement = ProjectDocument.CreateElement("Editors")
                    mvarSolutionElement.AppendChild(mvarEditorsElement)

                    mvarDashboardsElement = ProjectDocument.CreateElement("Dashboards")
                    mvarSolutionElement.AppendChild(mvarDashboardsElement)

                    ProjectDocument.Save(mvarItemFile)
                End If

            Else
                ' An older layout stores dashboards under Documents; it is converted before the
                ' scan so the loop below meets a Dashboards element instead. The change stays in
                ' memory until the project document is next saved.
                If Not mvarSolutionElement.SelectSingleNode("Documents") Is Nothing Then
                    ConvertDocumentsXmlTreeToDashboardsXmlTree()
                End If

                ' The loop variable is XmlElement, so a comment or other non-element child cannot
                ' be cast; the resulting exception is caught below and the solution stays invalid.
                For Each mvarNode In mvarSolutionElement.ChildNodes

                    mvarNodeName = mvarNode.Name

                    ' For each connection child the first attribute must be name; otherwise Exit
                    ' Sub ends the whole initialisation, so later children are never read. For
                    ' example a Server element with no attributes leaves Designers unassigned and
                    ' the solution invalid.
                    If mvarNodeName = "Server" Then
                        If mvarNode.Attributes.Count <= 0 Then Exit Sub

                        If Not mvarNode.Attributes(0).Name = "name" Then Exit Sub

                        ' In dynamic-document mode the element reference stays Nothing, which
                        ' later makes ChangeConnection return early.
                        If Not IsDynamicDocumentSolution Then
                            mvarServerName = mvarNode.Attributes(0).Value
                            mvarServerElement = mvarNode
                        End If
                    ElseIf mvarNodeName = "datasourceinfo" Then
                        If mvarNode.Attributes.Count <= 0 Then Exit Sub

                        If Not mvarNode.Attributes(0).Name = "name" Then Exit Sub

                        If Not IsDynamicDocumentSolution Then
                            mvarDataSourceInfo = mvarNode.Attributes(0).Value
                            mvarDataSourceInfoElement = mvarNode
                        End If
                    ElseIf mvarNodeName = "Database" Then
                        If mvarNode.Attributes.Count <= 0 Then Exit Sub

                        If Not mvarNode.Attributes(0).Name = "name" Then Exit Sub

                        If Not IsDynamicDocumentSolution Then
                            mvarDatabaseName = mvarNode.Attributes(0).Value
                            mvarDatabaseElement = mvarNode
                        End If
                    ElseIf mvarNodeName = "Cube" Then
                        If mvarNode.Attributes.Count <= 0 Then Exit Sub

                        If Not mvarNode.Attributes(0).Name = "name" Then Exit Sub

                        If Not IsDynamicDocumentSolution Then
                            mvarCubeName = mvarNode.Attributes(0).Value
                            mvarCubeElement = mvarNode
                        End If
                    ElseIf mvarNodeName = "Designers" Then
                        ' Container elements are stored without checks; their children are only
                        ' read by the lazy collection properties.
                        mvarDesignersElement = mvarNode
                    ElseIf mvarNodeName = "Editors" Then
                        mvarEditorsElement = mvarNode
                    ElseIf mvarNodeName = "Dashboards" Then
                        mvarDashboardsElement = mvarNode
                    End If

                Next
            End If

            ' Outside dynamic projects, server, database and cube names must all be non-blank. A
            ' solution just created from an empty element has unnamed children, so it does not
            ' become valid on this pass.
            If Not Project.IsDynamicProject Then
                If mvarServerName.Trim.Length <= 0 Then Exit Sub
                If mvarDatabaseName.Trim.Length <= 0 Then Exit Sub
                If mvarCubeName.Trim.Length <= 0 Then Exit Sub
            End If

            ' The only place where the solution becomes valid.
            mvarIsValidDocument = True

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' While the solution is invalid, a new element must pass validation and triggers full
    ''' initialisation. Once valid, the element is swapped in without checks, and the cached child
    ''' element references keep pointing at the previous element's children.
    ''' </summary>
    Friend Property SolutionElement() As XmlElement
        Get
            Return mvarSolutionElement
        End Get
        Set(ByVal Value As XmlElement)
            If Not IsValidDocument Then
                If ValidateSolutionElement(Value) Then
                    mvarSolutionElement = Value
                    InitialiseDocument()
                End If
            Else
                mvarSolutionElement = Value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Fetched from the project on every call rather than cached.
    ''' </summary>
    Friend ReadOnly Property ProjectDocument() As CubePlayerXmlDocument
        Get
            Return mvarProject.ProjectDocument()
        End Get
    End Property

    ''' <summary>
    ''' Writes the four connection names from the fields back into the name attributes, skipping any
    ''' field that is empty or whose element is missing, so an empty string never clears an
    ''' attribute. The project file is saved even when nothing changed; any exception is swallowed
    ''' and nothing is reported.
    ''' </summary>
    Public Sub SaveConntectionProperties()
        Try
            If Not ProjectDocument Is Nothing Then
                If Not String.IsNullOrEmpty(mvarServerName) AndAlso Not mvarServerElement Is Nothing Then
                    mvarServerElement.SetAttribute("name", mvarServerName)
                End If
                If Not String.IsNullOrEmpty(mvarDatabaseName) AndAlso Not mvarDatabaseElement Is Nothing Then
                    mvarDatabaseElement.SetAttribute("name", mvarDatabaseName)
                End If
                If Not String.IsNullOrEmpty(mvarDataSourceInfo) AndAlso Not mvarDataSourceInfoElement Is Nothing Then
                    mvarDataSourceInfoElement.SetAttribute("name", mvarDataSourceInfo)
                End If
                If Not String.IsNullOrEmpty(mvarCubeName) AndAlso Not mvarCubeElement Is Nothing Then
                    mvarCubeElement.SetAttribute("name", mvarCubeName)
                End If

                ProjectDocument.Save(mvarItemFile)
            End If
        Catch ex As Exception
        End Try
    End Sub

#End Region

#Region "Class properties"

    ''' <summary>
    ''' Setting a connection property changes only the field; the XML is updated by
    ''' SaveConntectionProperties or ChangeConnection.
    ''' </summary>
    Public Overridable Property ServerName() As String
        Get
            Return mvarServerName
        End Get
        Set(ByVal Value As String)
            mvarServerName = Value
        End Set
    End Property


    Public Overridable Property DatabaseName() As String
        Get
            Return mvarDatabaseName
        End Get
        Set(ByVal Value As String)
            mvarDatabaseName = Value
        End Set
    End Property

    Public Overridable Property DataSourceInfo() As String
        Get
            Return mvarDataSourceInfo
        End Get
        Set(ByVal Value As String)
            mvarDataSourceInfo = Value
        End Set
    End Property

    Public Overridable Property CubeName() As String
        Get
            Return mvarCubeName
        End Get
        Set(ByVal Value As String)
            mvarCubeName = Value
        End Set
    End Property

    ''' <summary>
    ''' Not read from or written to the XML by this class; Clone copies it to the new solution.
    ''' </summary>
    Public Overridable Property DisplayName() As String
        Get
            Return mvarDisplayName
        End Get
        Set(ByVal Value As String)
            mvarDisplayName = Value
        End Set
    End Property


#Region "Query"

    ''' <summary>
    ''' Loads only while the collection is empty: an empty result is rescanned on every read, and
    ''' once items exist later changes to the XML are not picked up. Each QueryDesigner child whose
    ''' first attribute is name maps to a file, e.g. name Q1 in solution Sales gives the project
    ''' location, then Sales\Designers\Q1.designer-cfg.
    ''' </summary>
    Public ReadOnly Property QueryDesigners() As QueryDesigners
        Get
            If mvarQueryDesigners.Count = 0 Then
                If mvarDesignersElement Is Nothing Then Return mvarQueryDesigners
                If mvarDesignersElement.ChildNodes Is Nothing Then Return mvarQueryDesigners
                If mvarDesignersElement.ChildNodes.Count <= 0 Then Return mvarQueryDesigners

                Dim xN As XmlNode
                Dim mvarFileName As String
                Dim mvarQueryDesigner As QueryDesigner

                For Each xN In mvarDesignersElement
                    If xN.Name = "QueryDesigner" Then
                        If xN.Attributes.Count > 0 Then
                            If xN.Attributes(0).Name = "name" Then
                                mvarFileName = Project.ItemLocation & "\"
                                mvarFileName = mvarFileName & ItemName & "\"
                                ' The folder name is the container element's own name, which is
                                ' Designers for elements read or created by this class.
                                mvarFileName = mvarFileName & mvarDesignersElement.Name & "\"
                                mvarFileName = mvarFileName & xN.Attributes("name").Value
                                mvarFileName = mvarFileName & ".designer-cfg"

                                mvarQueryDesigner = New QueryDesigner(Me, mvarFileName)
                                ' A file that does not load as a valid designer is skipped without
                                ' a message, while its entry stays in the project XML.
                                If mvarQueryDesigner.IsValidDocument Then
                                    ' Linking the designer to its entry is what lets UnRegister
                                    ' and Rename find and edit it later.
                                    mvarQueryDesigner.SolutionQueryElement = xN
                                    mvarQueryDesigners.Add(mvarQueryDesigner)
                                End If
                            End If
                        End If
                    End If
                Next
            End If

            ' Returns the same collection instance on every read, so callers that add or remove
            ' through it change this solution's list.
            QueryDesigners = mvarQueryDesigners
        End Get
    End Property

    ''' <summary>
    ''' Same lazy loading rule and path scheme as QueryDesigners, with Editors as folder and
    ''' .editor-cfg as extension.
    ''' </summary>
    Public ReadOnly Property QueryEditors() As QueryEditors
        Get

            If mvarQueryEditors.Count = 0 Then
                If mvarEditorsElement Is Nothing Then Return mvarQueryEditors
                If mvarEditorsElement.ChildNodes Is Nothing Then Return mvarQueryEditors
                If mvarEditorsElement.ChildNodes.Count <= 0 Then Return mvarQueryEditors

                Dim xN As XmlNode
                Dim mvarFileName As String
                Dim mvarQueryEditor As QueryEditor

                For Each xN In mvarEditorsElement
                    If xN.Name = "QueryEditor" Then
                        If xN.Attributes.Count > 0 Then
                            If xN.Attributes(0).Name = "name" Then
                                mvarFileName = Project.ItemLocation & "\"
                                mvarFileName = mvarFileName & ItemName & "\"
                                mvarFileName = mvarFileName & mvarEditorsElement.Name & "\"
                                mvarFileName = mvarFileName & xN.Attributes("name").Value
                                mvarFileName = mvarFileName & ".editor-cfg"

                                mvarQueryEditor = New QueryEditor(Me, mvarFileName)
                                If mvarQueryEditor.IsValidDocument Then
                                    mvarQueryEditor.SolutionQueryElement = xN
                                    mvarQueryEditors.Add(mvarQueryEditor)
                                End If
                            End If
                        End If
                    End If
                Next
            End If

            QueryEditors = mvarQueryEditors
        End Get
    End Property

    ''' <summary>
    ''' Same lazy loading as the other collections, plus a one-time migration of older document
    ''' files into dashboard files.
    ''' </summary>
    Public ReadOnly Property QueryDashboards() As QueryDashBoards
        Get
            If mvarQueryDashboards.Count = 0 Then
                If mvarDashboardsElement Is Nothing Then Return mvarQueryDashboards
                If mvarDashboardsElement.ChildNodes Is Nothing Then Return mvarQueryDashboards
                If mvarDashboardsElement.ChildNodes.Count <= 0 Then Return mvarQueryDashboards

                Dim xN As XmlNode
                Dim mvarFileName As String
                Dim mvarOldFileName As String
                Dim mvarQueryDashboard As QueryDashBoard

                For Each xN In mvarDashboardsElement
                    ' Matching is case-sensitive, so only QueryDashBoard with a capital B is
                    ' loaded, the name Register and the converter below write.
                    If xN.Name = "QueryDashBoard" Then
                        If xN.Attributes.Count > 0 Then
                            If xN.Attributes(0).Name = "name" Then
                                mvarFileName = Project.ItemLocation & "\"
                                mvarFileName = mvarFileName & ItemName & "\"
                                mvarFileName = mvarFileName & mvarDashboardsElement.Name & "\"
                                mvarFileName = mvarFileName & xN.Attributes("name").Value
                                mvarFileName = mvarFileName & ".dashboard-cfg"

                                ' When the dashboard file is missing, the older
                                ' Documents\name.document-cfg is looked for; if found, the
                                ' Dashboards folder is created and the file converted, leaving the
                                ' old file in place. Without either file the entry is skipped.
                                If Not IO.File.Exists(mvarFileName) Then
                                    mvarOldFileName = Project.ItemLocation & "\"
                                    mvarOldFileName = mvarOldFileName & ItemName & "\"
                                    mvarOldFileName = mvarOldFileName & "Documents\"
                                    mvarOldFileName = mvarOldFileName & xN.Attributes("name").Value
                                    mvarOldFileName = mvarOldFileName & ".document-cfg"

                                    If IO.File.Exists(mvarOldFileName) Then
                                        Dim DirectoryName As String = Path.GetDirectoryName(mvarFileName)
                                        If Not Directory.Exists(DirectoryName) Then Directory.CreateDirectory(DirectoryName)
                                        TranslateDocumentFileToDashboardFile(mvarOldFileName, mvarFileName)
                                    Else
                                        Continue For
                                    End If
                                End If

                                ' Dashboards are built from the client and a True flag rather than
                                ' from this solution; Client is Nothing when the project has none.
                                mvarQueryDashboard = New QueryDashBoard(Client, mvarFileName, True)
                                If mvarQueryDashboard.IsValidDocument Then
                                    mvarQueryDashboard.SolutionQueryElement = xN
                                    mvarQueryDashboards.Add(mvarQueryDashboard)
                                End If
                            End If
                        End If
                    End If
                Next
            End If

            Return mvarQueryDashboards
        End Get
    End Property

#End Region
    Public ReadOnly Property Project() As Project
        Get
            Return mvarProject
        End Get
    End Property

    ''' <summary>
    ''' Returns Nothing when the project has no client.
    ''' </summary>
    Public ReadOnly Property Client() As Client
        Get
            If mvarProject.Client Is Nothing Then Return Nothing
            Return mvarProject.Client
        End Get
    End Property

    Public Overrides Property ItemDescription() As String
        Get
            Return mvarItemDescription
        End Get
        Set(ByVal Value As String)
            mvarItemDescription = Value
        End Set
    End Property

    ''' <summary>
    ''' Forwards to the project, so the value is shared by every solution of that project.
    ''' </summary>
    Public Property IsTempSolution() As Boolean
        Get
            Return Project.IsTempProject
        End Get
        Set(ByVal Value As Boolean)
            Project.IsTempProject = Value
        End Set
    End Property

    Public Property IsDynamicDocumentSolution() As Boolean
        Get
            Return mvarIsDynamicDocumentSolution
        End Get
        Set(ByVal Value As Boolean)
            mvarIsDynamicDocumentSolution = Value
        End Set
    End Property

    ''' <summary>
    ''' Rebuilt on every read. A dynamic solution shows its name, the combined count of editors and
    ''' dashboards, then a numbered list with editors first and numbering continuing through
    ''' dashboards, e.g. two editors and one dashboard give count 3 and entries 1, 2, 3. Otherwise
    ''' it shows server, database and cube, each value on its own line indented by 15 spaces.
    ''' </summary>
    Public Overrides ReadOnly Property ShortTooltip() As String
        Get
            mvarShortTooltip = vbCrLf

            Dim mvarErr As Boolean
            Dim MyErrorInfo As VirtualErrorInfoBase

            If IsDynamicDocumentSolution Then

                mvarShortTooltip = mvarShortTooltip & " " & My.Resources.CubePlayerLocalization.Z00001_NAME & ": " & vbCrLf & Space(15) & ItemName & vbCrLf
                ' Reading QueryEditors and QueryDashboards here can trigger their lazy loading.
                mvarShortTooltip = mvarShortTooltip & " " & My.Resources.CubePlayerLocalization.Z00004_OBJECTS_NUMBER & ": " & vbCrLf & Space(15) & (QueryEditors.Count + QueryDashboards.Count).ToString

                Dim mvarCount As Integer = 1
                If Not QueryEditors Is Nothing Then
                    If QueryEditors.Count > 0 Then
                        Dim mvarQueryEditor As QueryEditor
                        For Each mvarQueryEditor In QueryEditors
                            mvarShortTooltip = mvarShortTooltip & vbCrLf & " " & mvarCount.ToString & ". " & mvarQueryEditor.ItemName
                            mvarCount = mvarCount + 1
                        Next
                    End If
                End If

                If Not QueryDashboards Is Nothing Then
                    If QueryDashboards.Count > 0 Then
                        Dim mvarQueryDashBoard As QueryDashBoard
                        For Each mvarQueryDashBoard In QueryDashboards
                            mvarShortTooltip = mvarShortTooltip & vbCrLf & " " & mvarCount.ToString & ". " & mvarQueryDashBoard.ItemName
                            mvarCount = mvarCount + 1
                        Next
                    End If
                End If

            Else
                mvarShortTooltip = mvarShortTooltip & " " & My.Resources.CubePlayerLocalization.Z00001_SERVER_NAME & ": " & vbCrLf & Space(15) & mvarServerName & vbCrLf
                mvarShortTooltip = mvarShortTooltip & " " & My.Resources.CubePlayerLocalization.Z00001_DATABASE_NAME & ": " & vbCrLf & Space(15) & mvarDatabaseName & vbCrLf
                mvarShortTooltip = mvarShortTooltip & " " & My.Resources.CubePlayerLocalization.Z00001_CUBE_NAME & ": " & vbCrLf & Space(15) & mvarCubeName & vbCrLf

                If Client Is Nothing Then
                    mvarErr = False
                ElseIf Client.InteropAdomdServerClient Is Nothing Then
                    mvarErr = False
                End If

                MyErrorInfo = Nothing
            End If
            ' A blank line is added at both ends of the text in both cases.
            mvarShortTooltip = mvarShortTooltip & vbCrLf

            Return mvarShortTooltip
        End Get
    End Property

#End Region

#Region "Queries handling"

#Region "Query Designers handling"

    ''' <summary>
    ''' Registration is by exact, case-sensitive name: a designer whose name is already present
    ''' makes the function return True with no change. Otherwise a QueryDesigner entry with name and
    ''' description is appended under Designers, the project file is saved, and only then is the
    ''' designer added to the collection and linked to the entry. Exceptions are swallowed and give
    ''' False; MyErrorInfo is not set.
    ''' </summary>
    Public Function RegisterDesignerQuery(ByVal MyQueryDesigner As QueryDesigner, ByRef MyErrorInfo As VirtualErrorInfoBase) As Boolean

        ' Reading the property first ensures the collection is loaded before the duplicate check.
        If Not QueryDesigners Is Nothing Then
            If mvarQueryDesigners.Count > 0 Then
                Dim mvarQueryDesignerItem As QueryDesigner

                For Each mvarQueryDesignerItem In mvarQueryDesigners
                    If mvarQueryDesignerItem.ItemName = MyQueryDesigner.ItemName Then
                        Return True
                    End If
                Next
            End If
        End If

        Dim mvarQueryDesignerElement As XmlElement

        Try
            mvarQueryDesignerElement = ProjectDocument.CreateElement("QueryDesigner")

            mvarQueryDesignerElement.SetAttribute("name", MyQueryDesigner.ItemName)
            mvarQueryDesignerElement.SetAttribute("description", MyQueryDesigner.ItemDescription)

            If mvarDesignersElement Is Nothing Then
                ' The Designers container is created on demand, so registration works for an
                ' element that lacked one.
                mvarDesignersElement = ProjectDocument.CreateElement("Designers")
                mvarSolutionElement.AppendChild(mvarDesignersElement)
            End If

            mvarDesignersElement.AppendChild(mvarQueryDesignerElement)
            ' If this save throws, the new entry stays in the in-memory tree while the designer is
            ' not added to the collection, and False is returned.
            ProjectDocument.Save(Project.ItemFile)

            mvarQueryDesigners.Add(MyQueryDesigner)
            MyQueryDesigner.SolutionQueryElement = mvarQueryDesignerElement

            Return True
        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' Finds the collection item with the same exact name and removes that item's entry, not the
    ''' argument's, then saves the project file, drops the item from the collection and deletes its
    ''' configuration file. The argument must still carry an entry. No match, an empty collection or
    ''' any exception gives False.
    ''' </summary>
    Public Function UnRegisterDesignerQuery(ByVal MyQueryDesigner As QueryDesigner, ByRef MyErrorInfo As VirtualErrorInfoBase) As Boolean

        If MyQueryDesigner.SolutionQueryElement Is Nothing Then Return False

        If mvarQueryDesigners Is Nothing Then Return False
        If mvarQueryDesigners.Count <= 0 Then Return False

        Dim mvarFileFound As Boolean = False
        Dim mvarQueryDesignerItem As QueryDesigner = Nothing
        Dim mvarFileName$

        For Each mvarQueryDesignerItem In mvarQueryDesigners
            If mvarQueryDesignerItem.ItemName = MyQueryDesigner.ItemName Then
                mvarFileFound = True
                Exit For
            End If
        Next

        Try
            If Not mvarFileFound Then Return False

            mvarFileName = mvarQueryDesignerItem.ItemFile

            mvarDesignersElement.RemoveChild(mvarQueryDesignerItem.SolutionQueryElement)

            ProjectDocument.Save(Project.ItemFile)

            ' The collection is not empty here, so reading the property does not reload it.
            Me.QueryDesigners.Remove(mvarQueryDesignerItem)

            ' Deleting the file comes last, so the configuration file survives whenever an earlier
            ' step throws.
            If File.Exists(mvarFileName) Then File.Delete(mvarFileName)

            Return True

        Catch ex As Exception
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Names are compared ignoring case: renaming q1 to Q1 returns True without touching anything,
    ''' and the item is found case-insensitively. The new path always uses the Designers folder of
    ''' the designer's own solution. The old file must exist and the new one must not; otherwise a
    ''' message box is shown and False returned. Exceptions are reported through EMSG_SenderName and
    ''' give False.
    ''' </summary>
    Public Function RenameDesignerQuery(ByRef MyQueryDesigner As QueryDesigner, ByVal MyNewName As String, ByRef MyErrorInfo As VirtualErrorInfoBase) As Boolean
        Dim i As Integer
        Dim MyFileFound As Boolean
        Dim mvarMessage As String
        Dim mvarOldFileName As String
        Dim mvarNewFileName As String

        If MyQueryDesigner.SolutionQueryElement Is Nothing Then Return False

        If MyQueryDesigner.ItemName.ToUpper.Equals(MyNewName.ToUpper) Then
            Return True
        End If

        MyFileFound = False

        If mvarQueryDesigners.Count = 0 Then
            Return MyFileFound
        Else
            ' Exit For leaves i at the matching index, which the update of the collection item
            ' below relies on.
            For i = 0 To (mvarQueryDesigners.Count - 1)
                If mvarQueryDesigners(i).ItemName.ToUpper.Equals(MyQueryDesigner.ItemName.ToUpper) Then
                    MyFileFound = True
                    Exit For
                End If
            Next i

            If Not MyFileFound Then Return False
        End If

        ' *** Rename the file.
        Try
            mvarOldFileName = MyQueryDesigner.ItemFile

            mvarNewFileName = MyQueryDesigner.Project.ItemLocation & "\"
            mvarNewFileName = mvarNewFileName & MyQueryDesigner.Solution.ItemName & "\"
            mvarNewFileName = mvarNewFileName & "Designers" & "\"
            mvarNewFileName = mvarNewFileName & MyNewName
            mvarNewFileName = mvarNewFileName & ".designer-cfg"

            If File.Exists(mvarOldFileName) Then
                If File.Exists(mvarNewFileName) Then
                    mvarMessage = My.Resources.CubePlayerLocalization.Z00004_Query & vbCrLf
                    mvarMessage = mvarMessage & "'" & mvarNewFileName & "'" & vbCrLf
                    mvarMessage = mvarMessage & My.Resources.CubePlayerLocalization.Z00004_Query_with_name_already_exist & "."
                    MsgBox(mvarMessage)
                    Return False
                Else
                    ' Rename moves the file on disk, so from here the designer's document is saved
                    ' under the new path.
                    Rename(mvarOldFileName, mvarNewFileName)
                    MyQueryDesigner.ItemName = MyNewName
                    MyQueryDesigner.ItemFile = mvarNewFileName

                    ' The project entry is updated and saved before the designer's own file, so
                    ' the project file already names the new file if the later save fails.
                    MyQueryDesigner.SolutionQueryElement.SetAttribute("name", MyNewName)
                    ProjectDocument.Save(Project.ItemFile)

                    MyQueryDesigner.ItemRoot.SetAttribute("name", MyNewName)
                    ' Saving the designer's document writes the new name attribute into the file
                    ' that was just moved.
                    MyQueryDesigner.QueryDocument.Save(mvarNewFileName)

                    MyQueryDesigner.ResetToolTip()

                    ' The item at index i is usually the designer passed in, in which case this
                    ' repeats the update; if it is another object with the same name, it is
                    ' brought in step too.
                    If Not mvarQueryDesigners.Item(i) Is Nothing Then
                        mvarQueryDesigners.Item(i).ItemName = MyNewName
                        mvarQueryDesigners.Item(i).ItemLocation = mvarQueryDesigners.Item(i).ItemLocation
                        mvarQueryDesigners.Item(i).ItemFile = mvarNewFileName

                        mvarQueryDesigners.Item(i).ResetToolTip()
                    End If
                End If

            Else
                mvarMessage = My.Resources.CubePlayerLocalization.Z00004_Query & vbCrLf
                mvarMessage = mvarMessage & "'" & mvarOldFileName & "'" & vbCrLf
                mvarMessage = mvarMessage & My.Resources.CubePlayerLocalization.Z00004_Query_with_name_not_exist & "."
                MsgBox(mvarMessage)
                Return False
            End If

            Return True

        Catch ex As Exception
            Orion.Utility.EMSG_SenderName(ex, "Modul RenameDesignerQuery")
        End Try
    End Function

#End Region

#Region "Query Editors handling"

    ''' <summary>
    ''' Same rules as RegisterDesignerQuery: an exact name already present gives True with no
    ''' change, the entry is appended under Editors (created if missing), the project file is saved,
    ''' then the editor is added and linked. Exceptions give False.
    ''' </summary>
    Public Function RegisterEditorQuery(ByVal MyQueryEditor As QueryEditor, ByRef MyErrorInfo As VirtualErrorInfoBase) As Boolean

        If Not QueryEditors Is Nothing Then
            If mvarQueryEditors.Count > 0 Then
                Dim MyQueryEditorItem As QueryEditor

                For Each MyQueryEditorItem In mvarQueryEditors
                    If MyQueryEditorItem.ItemName = MyQueryEditor.ItemName Then
                        Return True
                    End If
                Next
            End If
        End If

        Dim mvarQueryEditorElement As XmlElement

        Try
            mvarQueryEditorElement = ProjectDocument.CreateElement("QueryEditor")

            mvarQueryEditorElement.SetAttribute("name", MyQueryEditor.ItemName)
            mvarQueryEditorElement.SetAttribute("description", MyQueryEditor.ItemDescription)

            If mvarEditorsElement Is Nothing Then
                mvarEditorsElement = ProjectDocument.CreateElement("Editors")
                mvarSolutionElement.AppendChild(mvarEditorsElement)
            End If

            mvarEditorsElement.AppendChild(mvarQueryEditorElement)
            ProjectDocument.Save(Project.ItemFile)

            QueryEditors.Add(MyQueryEditor)
            MyQueryEditor.SolutionQueryElement = mvarQueryEditorElement

            Return True
        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' Same sequence as UnRegisterDesignerQuery: match by exact name, remove that item's entry,
    ''' save, drop from the collection, delete the file last; any failure gives False.
    ''' </summary>
    Public Function UnRegisterEditorQuery(ByVal MyQueryEditor As QueryEditor, ByRef MyErrorInfo As VirtualErrorInfoBase) As Boolean

        If MyQueryEditor.SolutionQueryElement Is Nothing Then Return False

        If mvarQueryEditors Is Nothing Then Return False
        If mvarQueryEditors.Count <= 0 Then Return False

        Dim mvarFileFound As Boolean = False
        Dim mvarQueryEditorItem As QueryEditor = Nothing
        Dim mvarFileName$

        For Each mvarQueryEditorItem In mvarQueryEditors
            If mvarQueryEditorItem.ItemName = MyQueryEditor.ItemName Then
                mvarFileFound = True
                Exit For
            End If
        Next

        Try

            If Not mvarFileFound Then Return False

            mvarFileName = mvarQueryEditorItem.ItemFile

            mvarEditorsElement.RemoveChild(mvarQueryEditorItem.SolutionQueryElement)

            ProjectDocument.Save(Project.ItemFile)

            Me.QueryEditors.Remove(mvarQueryEditorItem)

            If File.Exists(mvarFileName) Then File.Delete(mvarFileName)

            Return True

        Catch ex As Exception
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Unlike the designer version, names are compared case-sensitively, so q1 to Q1 is a real
    ''' rename. The new path uses the Editors folder of the editor's own solution; messages are
    ''' fixed English text in a message box. Exceptions give False without a message.
    ''' </summary>
    Public Function RenameEditorQuery(ByRef MyQueryEditor As QueryEditor, ByVal MyNewName As String, ByRef MyErrorInfo As VirtualErrorInfoBase) As Boolean
        Dim i As Integer
        Dim MyFileFound As Boolean
        Dim mvarMessage As String
        Dim mvarOldFileName As String
        Dim mvarNewFileName As String

        If MyQueryEditor.SolutionQueryElement Is Nothing Then Return False

        If MyQueryEditor.ItemName.Equals(MyNewName) Then
            Return True
        End If

        MyFileFound = False

        If mvarQueryEditors.Count = 0 Then
            Return MyFileFound
        Else
            For i = 0 To (mvarQueryEditors.Count - 1)
                If mvarQueryEditors(i).ItemName.Equals(MyQueryEditor.ItemName) Then
                    MyFileFound = True
                    Exit For
                End If
            Next i

            If Not MyFileFound Then Return False
        End If

        ' *** Rename the file.
        Try
            mvarOldFileName = MyQueryEditor.ItemFile

            mvarNewFileName = MyQueryEditor.Project.ItemLocation & "\"
            mvarNewFileName = mvarNewFileName & MyQueryEditor.Solution.ItemName & "\"
            mvarNewFileName = mvarNewFileName & "Editors" & "\"
            mvarNewFileName = mvarNewFileName & MyNewName
            mvarNewFileName = mvarNewFileName & ".editor-cfg"

            If File.Exists(mvarOldFileName) Then

                ' A new path equal to the old one ignoring case is allowed, which lets a case-only
                ' rename go through where the file system treats q1.editor-cfg and Q1.editor-cfg
                ' as the same file.
                If File.Exists(mvarNewFileName) And Not mvarNewFileName.ToLower = mvarOldFileName.ToLower Then
                    mvarMessage = "Query " & vbCrLf
                    mvarMessage = mvarMessage & "'" & mvarNewFileName & "'" & vbCrLf
                    mvarMessage = mvarMessage & "already exists. " & vbCrLf
                    mvarMessage = mvarMessage & "Cannot rename the query."
                    MessageBox.Show(mvarMessage, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Return False

                Else
                    Rename(mvarOldFileName, mvarNewFileName)
                    MyQueryEditor.ItemName = MyNewName
                    MyQueryEditor.ItemFile = mvarNewFileName

                    MyQueryEditor.SolutionQueryElement.SetAttribute("name", MyNewName)
                    ProjectDocument.Save(Project.ItemFile)

                    MyQueryEditor.ItemRoot.SetAttribute("name", MyNewName)
                    MyQueryEditor.QueryDocument.Save(mvarNewFileName)

                    MyQueryEditor.ResetToolTip()

                    ' Keeps the collection item at the index found above in step when it is not
                    ' the editor passed in.
                    If Not mvarQueryEditors.Item(i) Is Nothing Then
                        mvarQueryEditors.Item(i).ItemName = MyNewName
                        mvarQueryEditors.Item(i).ItemLocation = mvarQueryEditors.Item(i).ItemLocation
                        mvarQueryEditors.Item(i).ItemFile = mvarNewFileName

                        mvarQueryEditors.Item(i).ResetToolTip()
                    End If
                End If

            Else
                mvarMessage = "Query " & vbCrLf
                mvarMessage = mvarMessage & "'" & mvarOldFileName & "'" & vbCrLf
                mvarMessage = mvarMessage & "doesn't exists. " & vbCrLf
                mvarMessage = mvarMessage & "Cannot rename the query."
                MessageBox.Show(mvarMessage, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return False
            End If
            Return True

        Catch ex As Exception

        End Try
    End Function

#End Region

#Region "Query Dashboards handling"

    ''' <summary>
    ''' Same duplicate rule and steps as the other Register functions, but without an error-info
    ''' parameter; the entry element is named QueryDashBoard so the lazy loader recognises it.
    ''' </summary>
    Public Function RegisterQueryDashboard(ByRef MyQueryDashboard As QueryDashBoard) As Boolean
        If Not QueryDashboards Is Nothing Then
            If mvarQueryDashboards.Count > 0 Then
                Dim MyQueryDashboardItem As QueryDashBoard

                For Each MyQueryDashboardItem In mvarQueryDashboards
                    If MyQueryDashboardItem.ItemName = MyQueryDashboard.ItemName Then Return True
                Next
            End If
        End If

        Dim mvarQueryDashboardElement As XmlElement

        Try
            mvarQueryDashboardElement = ProjectDocument.CreateElement("QueryDashBoard")

            mvarQueryDashboardElement.SetAttribute("name", MyQueryDashboard.ItemName)
            mvarQueryDashboardElement.SetAttribute("description", MyQueryDashboard.ItemDescription)

            If mvarDashboardsElement Is Nothing Then
                mvarDashboardsElement = ProjectDocument.CreateElement("Dashboards")
                mvarSolutionElement.AppendChild(mvarDashboardsElement)
            End If

            mvarDashboardsElement.AppendChild(mvarQueryDashboardElement)
            ProjectDocument.Save(Project.ItemFile)

            QueryDashboards.Add(MyQueryDashboard)
            MyQueryDashboard.SolutionQueryElement = mvarQueryDashboardElement

            Return True
        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' Same sequence as the other UnRegister functions: match by exact name, remove that item's
    ''' entry, save, drop from the collection, delete the file last; any failure gives False.
    ''' </summary>
    Public Function UnRegisterQueryDashboard(ByRef MyQueryDashboard As QueryDashBoard) As Boolean

        If MyQueryDashboard.SolutionQueryElement Is Nothing Then Return False

        If mvarQueryDashboards Is Nothing Then Return False
        If mvarQueryDashboards.Count <= 0 Then Return False

        Dim mvarFileFound As Boolean = False
        Dim mvarQueryDashboardItem As QueryDashBoard = Nothing
        Dim mvarFileName$

        For Each mvarQueryDashboardItem In mvarQueryDashboards
            If mvarQueryDashboardItem.ItemName = MyQueryDashboard.ItemName Then
                mvarFileFound = True
                Exit For
            End If
        Next

        Try

            If Not mvarFileFound Then Return False

            mvarFileName = mvarQueryDashboardItem.ItemFile

            mvarDashboardsElement.RemoveChild(mvarQueryDashboardItem.SolutionQueryElement)

            ProjectDocument.Save(Project.ItemFile)

            QueryDashboards.Remove(mvarQueryDashboardItem)

            If File.Exists(mvarFileName) Then File.Delete(mvarFileName)

            Return True

        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Names are compared case-sensitively. The new path is built from this solution's ItemLocation
    ''' and name rather than the dashboard's project, under the fixed Dashboards folder. There is no
    ''' exemption for case-only renames, so where the file system ignores case, d1 to D1 finds the
    ''' new path present and reports that the dashboard already exists.
    ''' </summary>
    Public Function RenameDashboardQuery(ByRef MyQueryDashboard As QueryDashBoard, ByVal MyNewName As String) As Boolean
        Dim i As Integer
        Dim MyFileFound As Boolean
        Dim mvarMessage As String
        Dim mvarOldFileName As String
        Const cDir As String = "Dashboards"
        Dim mvarNewFileName As String

        If MyQueryDashboard.SolutionQueryElement Is Nothing Then Return False

        If MyQueryDashboard.ItemName.Equals(MyNewName) Then
            Return True
        End If

        MyFileFound = False

        If mvarQueryDashboards.Count = 0 Then
            Return MyFileFound
        Else
            For i = 0 To (mvarQueryDashboards.Count - 1)
                If mvarQueryDashboards(i).ItemName.Equals(MyQueryDashboard.ItemName) Then
                    MyFileFound = True
                    Exit For
                End If
            Next i

            If Not MyFileFound Then Return False
        End If

        ' *** Rename the file.
        Try
            mvarOldFileName = MyQueryDashboard.ItemFile
            ' ItemLocation was copied from the project at construction, so this normally matches
            ' the folder the loader reads from.
            mvarNewFileName = ItemLocation & "\" & ItemName & "\" & cDir & "\" & MyNewName & ".dashboard-cfg"

            If File.Exists(mvarOldFileName) Then

                If File.Exists(mvarNewFileName) Then
                    mvarMessage = "Dashboard " & vbCrLf
                    mvarMessage = mvarMessage & "'" & mvarNewFileName & "'" & vbCrLf
                    mvarMessage = mvarMessage & "already exists. " & vbCrLf
                    mvarMessage = mvarMessage & "Cannot rename the dashboard."
                    MessageBox.Show(mvarMessage, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Return False

                Else
                    Rename(mvarOldFileName, mvarNewFileName)
                    MyQueryDashboard.ItemName = MyNewName
                    MyQueryDashboard.ItemFile = mvarNewFileName

                    MyQueryDashboard.SolutionQueryElement.SetAttribute("name", MyNewName)
                    ProjectDocument.Save(Project.ItemFile)

                    MyQueryDashboard.ItemRoot.SetAttribute("name", MyNewName)
                    MyQueryDashboard.QueryDocument.Save(mvarNewFileName)

                    MyQueryDashboard.ResetToolTip()

                    If Not mvarQueryDashboards.Item(i) Is Nothing Then
                        mvarQueryDashboards.Item(i).ItemName = MyNewName
                        mvarQueryDashboards.Item(i).ItemLocation = mvarQueryDashboards.Item(i).ItemLocation
                        mvarQueryDashboards.Item(i).ItemFile = mvarNewFileName

                        mvarQueryDashboards.Item(i).ResetToolTip()
                    End If
                End If

            Else
                mvarMessage = "Dashboard " & vbCrLf
                mvarMessage = mvarMessage & "'" & mvarOldFileName & "'" & vbCrLf
                mvarMessage = mvarMessage & "doesn't exists. " & vbCrLf
                mvarMessage = mvarMessage & "Cannot rename the dashboard."
                MessageBox.Show(mvarMessage, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return False
            End If
            Return True

        Catch ex As Exception

        End Try
    End Function

#End Region
#End Region

#Region "Manager 4 related functions"

    ''' <summary>
    ''' A .bbk file, matched ignoring case, goes to ParseManagerProclarityQuery. Any other file is
    ''' read as text: an empty file gives a message and an empty collection, XML must have a root
    ''' element whose first child is mdxCommands, and each mdxCommand whose first two attributes are
    ''' date and queryName becomes a temporary editor if it loads as valid. Parse errors show the
    ''' parser message and return Nothing; other errors show a generic message and return Nothing.
    ''' </summary>
    Public Function ParseManager4Query(ByVal MyFilename As String) As QueryTempEditors
        ' Only the first 400 characters are searched for an XML declaration, so a declaration
        ' further in is not recognised.
        Dim MaxLenght As Integer = 400
        Try
            If MyFilename IsNot Nothing AndAlso MyFilename.ToLower.EndsWith(".bbk") Then
                Return ParseManagerProclarityQuery(MyFilename)
            End If
            Dim mvarQueryTempEditors As New QueryTempEditors(Me)
            Dim mvarQueriesElement As XmlElement = Nothing
            Dim errorInfo As VirtualErrorInfoBase = Nothing
            Dim fileContent = XMLHelper.ReadFile(MyFilename, errorInfo)

            If fileContent = "" Then
                MessageBox.Show("File is empty.", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return mvarQueryTempEditors
            End If

            ' Substring needs a length no larger than the text, e.g. a 120-character file is
            ' searched in full.
            If fileContent.Length < 400 Then
                MaxLenght = fileContent.Length
            End If

            ' Text without a declaration is wrapped as one mdxCommand, with the MDX in CDATA
            ' and the file name as queryName. Text containing "]]>" breaks the wrapper and
            ' ends in the XML parse message.
            If Not fileContent.Substring(0, MaxLenght).ToLower.Contains("<?xml") Then
                ' Escaping keeps characters in the file name from breaking the queryName
                ' attribute, e.g. a&b.mdx becomes a&amp;b.mdx.
                fileContent = String.Format("<?xml version='1.0'  encoding='ISO-8859-2' standalone='yes' ?><root><mdxCommands><mdxCommand date='2008-01-01T00:00:00' queryName='{0}' queryDescription=''><mdxQuery><![CDATA[{1}]]></mdxQuery></mdxCommand></mdxCommands></root>", System.Security.SecurityElement.Escape(New IO.FileInfo(MyFilename).Name), fileContent)
            End If

            mvarEncoding = Encoding.Unicode

            Dim mvarQueryDocument As New CubePlayerXmlDocument()
            ' With no resolver, no external DTD or entity is fetched while the text is parsed.
            mvarQueryDocument.XmlResolver = Nothing
            mvarQueryDocument.LoadXml(fileContent)

            Dim xNL As XmlNodeList = mvarQueryDocument.GetElementsByTagName("root")

            If xNL.Count <= 0 Then Return mvarQueryTempEditors
            Dim xN As XmlNode = xNL.Item(0)

            If Not xN.Name = "root" Then Return mvarQueryTempEditors
            If xN.ChildNodes.Count <= 0 Then Return mvarQueryTempEditors

            ' Only the first child of root is examined, so a comment or other node before
            ' mdxCommands leaves nothing found and an empty collection is returned.
            If xN.ChildNodes(0).Name = "mdxCommands" Then
                mvarQueriesElement = xN.ChildNodes(0)
            End If

            If mvarQueriesElement Is Nothing Then Return mvarQueryTempEditors
            If mvarQueriesElement.ChildNodes Is Nothing Then Return mvarQueryTempEditors
            If mvarQueriesElement.ChildNodes.Count <= 0 Then Return mvarQueryTempEditors

            Dim xListChildNode As XmlElement
            Dim mvarQueryEditor As QueryTempEditor

            ' A non-element child cannot be cast to XmlElement, and an mdxCommand with only one
            ' attribute makes the second index throw; both end in the generic message.
            For Each xListChildNode In mvarQueriesElement.ChildNodes
                If xListChildNode.Name = "mdxCommand" Then
                    If xListChildNode.Attributes.Count > 0 Then

                        If xListChildNode.Attributes(0).Name = "date" _
                        AndAlso xListChildNode.Attributes(1).Name = "queryName" Then

                            mvarQueryEditor = New QueryTempEditor(Me)
                            ' Whether the command becomes an editor is decided by QueryTempEditor
                            ' from the element it is given.
                            mvarQueryEditor.ItemRoot = xListChildNode

                            If mvarQueryEditor.IsValidDocument Then
                                mvarQueryTempEditors.Add(mvarQueryEditor)
                            End If
                        End If
                    End If
                End If
            Next

            Return mvarQueryTempEditors
        Catch rex As Xml.XmlException
            MessageBox.Show(String.Format("Error occured while parsing XML file.{0}{1}", vbCrLf, rex.Message), "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
        Catch ex As Exception
            MessageBox.Show("File is not in any of supported formats.", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Turns the briefing pages of a .bbk file into an mdxCommands document and then parses it like
    ''' an XML file. Each page contributes its first MDX command, named after the file; with three
    ''' pages in book.bbk the names are book.bbk, book.bbk (2) and book.bbk (3).
    ''' </summary>
    Private Function ParseManagerProclarityQuery(ByVal MyFilename As String) As QueryTempEditors
        ' The converter is created outside the Try, so exceptions while reading the .bbk file
        ' reach the caller instead of a message box.
        Dim converter As New ProclarityFormatConverter(MyFilename)
        Dim fileContent As String = Nothing
        Dim mdxCommandsXml As New StringBuilder()
        Dim bookName As String = New IO.FileInfo(MyFilename).Name
        Dim pageName As String = bookName
        For Each briefingPage As ProclarityFormatConverter.BriefingPage3 In converter.BriefingPages
            ' The list keeps one query a name, so the pages after the first are numbered.
            If mdxCommandsXml.Length > 0 Then pageName = String.Format("{0} ({1})", bookName, converter.BriefingPages.IndexOf(briefingPage) + 1)
            ' The MDX text goes into CDATA unescaped, while the page name is escaped for the
            ' attribute.
            mdxCommandsXml.Append(String.Format("<mdxCommand date='2008-01-01T00:00:00' queryName='{0}' queryDescription=''><mdxQuery><![CDATA[{1}]]></mdxQuery></mdxCommand>", System.Security.SecurityElement.Escape(pageName), briefingPage.MdxCommands(0)))
        Next
        If mdxCommandsXml.Length > 0 Then
            fileContent = String.Format("<?xml version='1.0'  encoding='ISO-8859-2' standalone='yes' ?><root><mdxCommands>{0}</mdxCommands></root>", mdxCommandsXml.ToString())
        End If
        Dim MaxLenght As Integer = 400
        Try
            Dim mvarQueryTempEditors As New QueryTempEditors(Me)
            Dim mvarQueriesElement As XmlElement = Nothing
            Dim errorInfo As VirtualErrorInfoBase = Nothing

            ' With no pages fileContent stays Nothing, which VB compares as equal to an empty
            ' string, so the file is reported as empty.
            If fileContent = "" Then
                MessageBox.Show("File is empty.", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return mvarQueryTempEditors
            End If

            If fileContent.Length < 400 Then
                MaxLenght = fileContent.Length
            End If

            If Not fileContent.Substring(0, MaxLenght).ToLower.Contains("<?xml") Then
                fileContent = String.Format("<?xml version='1.0'  encoding='ISO-8859-2' standalone='yes' ?><root><mdxCommands><mdxCommand date='2008-01-01T00:00:00' queryName='{0}' queryDescription=''><mdxQuery><![CDATA[{1}]]></mdxQuery></mdxCommand></mdxCommands></root>", New IO.FileInfo(MyFilename).Name, fileContent)
            End If

            mvarEncoding = Encoding.Unicode

            Dim mvarQueryDocument As New CubePlayerXmlDocument()
            mvarQueryDocument.XmlResolver = Nothing
            mvarQueryDocument.LoadXml(fileContent)

            Dim xNL As XmlNodeList = mvarQueryDocument.GetElementsByTagName("root")

            If xNL.Count <= 0 Then Return mvarQueryTempEditors
            Dim xN As XmlNode = xNL.Item(0)

            If Not xN.Name = "root" Then Return mvarQueryTempEditors
            If xN.ChildNodes.Count <= 0 Then Return mvarQueryTempEditors

            If xN.ChildNodes(0).Name = "mdxCommands" Then
                mvarQueriesElement = xN.ChildNodes(0)
            End If

            If mvarQueriesElement Is Nothing Then Return mvarQueryTempEditors
            If mvarQueriesElement.ChildNodes Is Nothing Then Return mvarQueryTempEditors
            If mvarQueriesElement.ChildNodes.Count <= 0 Then Return mvarQueryTempEditors

            Dim xListChildNode As XmlElement
            Dim mvarQueryEditor As QueryTempEditor

            For Each xListChildNode In mvarQueriesElement.ChildNodes
                If xListChildNode.Name = "mdxCommand" Then
                    If xListChildNode.Attributes.Count > 0 Then

                        If xListChildNode.Attributes(0).Name = "date" _
                        AndAlso xListChildNode.Attributes(1).Name = "queryName" Then

                            mvarQueryEditor = New QueryTempEditor(Me)
                            mvarQueryEditor.ItemRoot = xListChildNode

                            If mvarQueryEditor.IsValidDocument Then
                                mvarQueryTempEditors.Add(mvarQueryEditor)
                            End If
                        End If
                    End If
                End If
            Next

            Return mvarQueryTempEditors
        Catch rex As Xml.XmlException
            ' Same error handling as the plain file parser, but the message names the BBK format.
            MessageBox.Show(String.Format("Error occured while parsing BBK file.{0}{1}", vbCrLf, rex.Message), "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
        Catch ex As Exception
            MessageBox.Show("File is not in any of supported formats.", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Writes a new editor configuration file at the project location, in this solution's Editors
    ''' folder, named after the temporary editor. It carries connection children, the MDX in a
    ''' QueryCommand CDATA section and empty containers, then loads it as a QueryEditor and copies
    ''' the temporary editor's parameters onto it. The editor is neither added to QueryEditors nor
    ''' to the project XML; RegisterEditorQuery does that. Any failure returns Nothing.
    ''' </summary>
    Public Function AddManager4Query(ByVal MyTempEditor As QueryTempEditor) As QueryEditor

        Dim mvarFileName As String

        Try
            mvarFileName = Project.ItemLocation & "\" & ItemName & "\" & "Editors"
            mvarFileName = mvarFileName & "\" & MyTempEditor.ItemName & ".editor-cfg"

            Dim mvarXmlDoc As New CubePlayerXmlDocument()
            ' When the document is saved through a TextWriter, the declaration's encoding is
            ' replaced by the writer's encoding, so the file's encoding comes from
            ' EncodingUtility.
            Dim xDeclaration As XmlDeclaration = mvarXmlDoc.CreateXmlDeclaration("1.0", "UTF-16", "")
            Dim mvarQueryElement As XmlElement = mvarXmlDoc.CreateElement("QueryEditor")
            mvarQueryElement.SetAttribute("name", MyTempEditor.ItemName)
            mvarQueryElement.SetAttribute("description", MyTempEditor.ItemDescription)
            mvarXmlDoc.AppendChild(mvarQueryElement)
            ' Inserting the declaration before the root makes it the first node of the document.
            mvarXmlDoc.InsertBefore(xDeclaration, mvarQueryElement)

            Dim mvarXmlSubNode As XmlElement
            mvarXmlSubNode = mvarXmlDoc.CreateElement("Server")
            mvarXmlSubNode.SetAttribute("name", MyTempEditor.ServerName)
            mvarQueryElement.AppendChild(mvarXmlSubNode)

            mvarXmlSubNode = mvarXmlDoc.CreateElement("datasourceinfo")
            mvarXmlSubNode.SetAttribute("name", MyTempEditor.DataSourceInfo)
            mvarQueryElement.AppendChild(mvarXmlSubNode)

            mvarXmlSubNode = mvarXmlDoc.CreateElement("Database")
            mvarXmlSubNode.SetAttribute("name", MyTempEditor.DatabaseName)
            mvarQueryElement.AppendChild(mvarXmlSubNode)

            mvarXmlSubNode = mvarXmlDoc.CreateElement("Cube")
            mvarXmlSubNode.SetAttribute("name", MyTempEditor.CubeName)
            mvarQueryElement.AppendChild(mvarXmlSubNode)

            mvarXmlSubNode = mvarXmlDoc.CreateElement("QueryCommand")
            mvarQueryElement.AppendChild(mvarXmlSubNode)
            ' CDATA keeps the MDX text verbatim, with no escaping of angle brackets or ampersands.
            Dim mvarXmlCDATASection As XmlCDataSection = mvarXmlDoc.CreateCDataSection(MyTempEditor.MdxCommand)
            mvarXmlSubNode.AppendChild(mvarXmlCDATASection)

            mvarXmlSubNode = mvarXmlDoc.CreateElement("QueryInternalQueries")
            mvarQueryElement.AppendChild(mvarXmlSubNode)

            mvarXmlSubNode = mvarXmlDoc.CreateElement("QueryParameters")
            mvarQueryElement.AppendChild(mvarXmlSubNode)

            mvarXmlSubNode = mvarXmlDoc.CreateElement("QueryLayouts")
            mvarQueryElement.AppendChild(mvarXmlSubNode)

            mvarXmlSubNode = mvarXmlDoc.CreateElement("QueryProperties")
            mvarQueryElement.AppendChild(mvarXmlSubNode)

            Try
                ' The False argument overwrites an existing file of the same name. Write errors
                ' are swallowed, and the load below then decides validity from whatever is on
                ' disk.
                Dim xmlDocSW As New StreamWriter(mvarFileName, False, EncodingUtility.GetDefaultCubePlayerEncoding)
                Try
                    mvarXmlDoc.Save(xmlDocSW)
                Finally
                    If Not xmlDocSW Is Nothing Then xmlDocSW.Close()
                End Try
            Catch eex As Exception
            End Try

            Dim mvarQueryEditor As New QueryEditor(Me, mvarFileName)
            If mvarQueryEditor.IsValidDocument Then

                If MyTempEditor.QueryParameters.Count > 0 Then
                    Dim i As Int32
                    Dim MyQueryParameter As QueryParameter
                    For i = 0 To MyTempEditor.QueryParameters.Count - 1
                        ' Each parameter is cloned onto the new editor, given its XML node and
                        ' saved; parameters that do not end up valid are left out.
                        MyQueryParameter = MyTempEditor.QueryParameters(i).Clone(mvarQueryEditor)
                        MyQueryParameter.CreateXMLNode()
                        If MyQueryParameter.IsValidDocument Then
                            MyQueryParameter.SaveDocument()
                            mvarQueryEditor.QueryParameters.Add(MyQueryParameter)
                        End If
                    Next
                End If

                Return mvarQueryEditor
            Else
                Return Nothing
            End If

        Catch ex As Exception
            Return Nothing
        End Try

    End Function

#End Region

#Region "Cloning function"

    ''' <summary>
    ''' Copies MySolution, not this instance, into MyProject. Unless forceClone is set, a solution
    ''' with no designers, editors or dashboards is not copied. A new folder with Designers, Editors
    ''' and Dashboards subfolders is created, the properties copied, the new solution registered
    ''' with the project, and each query file copied, loaded and registered. Returns Nothing when
    ''' nothing is copied, the target folder already exists or project registration fails.
    ''' </summary>
    Public Function Clone(ByRef MyProject As Project, _
                          ByRef MySolution As Solution, _
                          ByVal MySolutionName As String, _
                          Optional ByVal MyDisplayName As String = "", _
                          Optional ByVal forceClone As Boolean = False) As Solution
        Dim i As Integer
        Dim CopyThisSolution As Boolean

        If forceClone Then
            CopyThisSolution = True
        Else
            CopyThisSolution = False

            ' Relational operators share one precedence and group left to right, so this reads as
            ' (Count > 0) = True.
            If MySolution.QueryDesigners.Count > 0 = True Then
                CopyThisSolution = True
            ElseIf MySolution.QueryEditors.Count > 0 = True Then
                CopyThisSolution = True
            ElseIf MySolution.QueryDashboards.Count > 0 = True Then
                CopyThisSolution = True
            End If
        End If

        If Not CopyThisSolution Then Return Nothing

        Dim mvarSolution As Solution = New Solution(MyProject)
        Dim mvarFileName As String


        ' The display name becomes the folder and solution name only when no folder of that name
        ' exists, e.g. display name Sales Copy with no such folder gives a solution called Sales
        ' Copy.
        If MyDisplayName <> "" Then
            Dim mvarTestDirInfo As DirectoryInfo
            mvarTestDirInfo = New DirectoryInfo(MyProject.ItemLocation & "\" & MyDisplayName)

            If Not mvarTestDirInfo.Exists Then
                MySolutionName = MyDisplayName
            End If
        End If

        Dim mvarDirInfo As DirectoryInfo = New DirectoryInfo(MyProject.ItemLocation & "\" & MySolutionName)
        Dim mvarDesignersDirInfo As DirectoryInfo
        Dim mvarEditorsDirInfo As DirectoryInfo
        Dim mvarDashboardsDirInfo As DirectoryInfo

        ' An existing target folder ends the clone with Nothing and nothing copied.
        If Not mvarDirInfo.Exists() Then

            mvarDirInfo.Create()
            mvarDesignersDirInfo = mvarDirInfo.CreateSubdirectory("Designers")
            mvarEditorsDirInfo = mvarDirInfo.CreateSubdirectory("Editors")
            mvarDashboardsDirInfo = mvarDirInfo.CreateSubdirectory("Dashboards")

            mvarSolution.ItemName = MySolutionName
            mvarSolution.ItemDescription = MySolution.ItemDescription

            mvarSolution.DisplayName = MySolution.DisplayName

            mvarSolution.ServerName = MySolution.ServerName
            mvarSolution.DatabaseName = MySolution.DatabaseName
            mvarSolution.CubeName = MySolution.CubeName
            mvarSolution.DataSourceInfo = MySolution.DataSourceInfo

            If MySolution.IsDynamicDocumentSolution Then
                mvarSolution.IsDynamicDocumentSolution = True
            End If

            Dim mvarErrorInfo As VirtualErrorInfoBase = Nothing

            ' Folders are already created at this point, so when registration fails they remain on
            ' disk while Nothing is returned.
            If MyProject.RegisterSolution(mvarSolution, mvarErrorInfo) Then

                If Not mvarDesignersDirInfo Is Nothing Then
                    If MySolution.QueryDesigners.Count > 0 Then
                        For i = 0 To (MySolution.QueryDesigners.Count - 1)
                            mvarFileName = mvarDesignersDirInfo.FullName
                            mvarFileName = mvarFileName & "\"
                            mvarFileName = mvarFileName & MySolution.QueryDesigners(i).ItemName
                            mvarFileName = mvarFileName & ".designer-cfg"

                            ' An existing file is neither overwritten nor registered, so such a
                            ' query is left out of the new solution.
                            If Not File.Exists(mvarFileName) Then

                                File.Copy(MySolution.QueryDesigners(i).ItemFile, mvarFileName)

                                Dim mvarExistingQueryDesiner As QueryDesigner = New QueryDesigner(mvarSolution, mvarFileName)

                                If mvarExistingQueryDesiner.IsValidDocument Then

                                    ' Registration goes through the new solution, writing the
                                    ' entry into its Solution element and saving the project file;
                                    ' its result is not checked.
                                    If mvarExistingQueryDesiner.Solution.RegisterDesignerQuery(mvarExistingQueryDesiner, mvarErrorInfo) Then
                                    End If
                                End If
                            End If
                        Next
                    End If
                End If

                If Not mvarEditorsDirInfo Is Nothing Then
                    If MySolution.QueryEditors.Count > 0 Then
                        For i = 0 To (MySolution.QueryEditors.Count - 1)
                            mvarFileName = mvarEditorsDirInfo.FullName
                            mvarFileName = mvarFileName & "\"
                            mvarFileName = mvarFileName & MySolution.QueryEditors(i).ItemName
                            mvarFileName = mvarFileName & ".editor-cfg"

                            If Not File.Exists(mvarFileName) Then

                                File.Copy(MySolution.QueryEditors(i).ItemFile, mvarFileName)

                                Dim mvarExistingQueryEditor As QueryEditor = New QueryEditor(mvarSolution, mvarFileName)

                                If mvarExistingQueryEditor.IsValidDocument Then

                                    If mvarExistingQueryEditor.Solution.RegisterEditorQuery(mvarExistingQueryEditor, mvarErrorInfo) Then
                                    End If
                                End If
                            End If
                        Next
                    End If
                End If

                If Not mvarEditorsDirInfo Is Nothing Then
                    If MySolution.QueryDashboards.Count > 0 Then
                        For i = 0 To (MySolution.QueryDashboards.Count - 1)
                            mvarFileName = mvarDashboardsDirInfo.FullName
                            mvarFileName = mvarFileName & "\"
                            mvarFileName = mvarFileName & MySolution.QueryDashboards(i).ItemName
                            mvarFileName = mvarFileName & ".dashboard-cfg"

                            If Not File.Exists(mvarFileName) Then

                                File.Copy(MySolution.QueryDashboards(i).ItemFile, mvarFileName)

                                ' Dashboards are built with the new solution's client and keep the
                                ' original's PartOfDynamicDocument flag.
                                Dim mvarExistingQueryDesiner As New QueryDashBoard(mvarSolution.Client, mvarFileName, MySolution.QueryDashboards(i).PartOfDynamicDocument)

                                If mvarExistingQueryDesiner.IsValidDocument Then

                                    If mvarSolution.RegisterQueryDashboard(mvarExistingQueryDesiner) Then
                                    End If
                                End If
                            End If
                        Next
                    End If
                End If

                Return mvarSolution
            End If

        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Dashboards are not counted here: a solution holding only dashboards returns False at the
    ''' first check, and so does a project location that does not exist.
    ''' </summary>
    Public Function CreateDynamicDocumentFile() As Boolean
        Dim CreateThisSolution As Boolean
        CreateThisSolution = True

        If QueryDesigners.Count > 0 = True Then
            CreateThisSolution = True
        ElseIf QueryEditors.Count > 0 = True Then
            CreateThisSolution = True
        Else
            Return False
        End If

        Dim mvarDirInfo As DirectoryInfo = New DirectoryInfo(Project.ItemLocation)

        If mvarDirInfo.Exists Then
        Else
            Return False
        End If

    End Function

#End Region

    ''' <summary>
    ''' Needs all three connection elements and a solution not in dynamic-document mode. For each of
    ''' server, database and cube, * or an empty string leaves it unchanged, as does a value equal
    ''' to the current one ignoring case; otherwise the first attribute, if it is name, and the
    ''' field are both updated. The project file is saved once, only if something changed;
    ''' exceptions are swallowed and the ByRef arguments are not modified.
    ''' </summary>
    Public Sub ChangeConnection(Optional ByRef MyServerName As String = "", Optional ByRef MyDatabaseName As String = "", Optional ByRef MyCubeName As String = "")
        If mvarServerElement Is Nothing Then Return
        If mvarDatabaseElement Is Nothing Then Return
        If mvarCubeElement Is Nothing Then Return

        If IsDynamicDocumentSolution Then Exit Sub

        Dim mvarFlag As Boolean = False

        Try

            ' Example: ChangeConnection("*", "Sales2") keeps the server, changes the database if
            ' it differs, and leaves the cube alone because its argument defaults to an empty
            ' string.
            If Not MyServerName = "*" Then
                If Not MyServerName = "" Then
                    If Not MyServerName.ToUpper.Equals(mvarServerName.ToUpper) Then
                        If Not mvarServerElement Is Nothing Then
                            If mvarServerElement.Attributes.Count > 0 Then
                                If mvarServerElement.Attributes(0).Name = "name" Then
                                    mvarServerElement.Attributes(0).Value = MyServerName
                                    mvarServerName = MyServerName
                                    mvarFlag = True
                                End If
                            End If
                        End If
                    End If
                End If
            End If

            If Not MyDatabaseName = "*" Then
                If Not MyDatabaseName = "" Then
                    If Not MyDatabaseName.ToUpper.Equals(mvarDatabaseName.ToUpper) Then
                        If Not mvarDatabaseElement Is Nothing Then
                            If mvarDatabaseElement.Attributes.Count > 0 Then
                                If mvarDatabaseElement.Attributes(0).Name = "name" Then
                                    mvarDatabaseElement.Attributes(0).Value = MyDatabaseName
                                    mvarDatabaseName = MyDatabaseName
                                    mvarFlag = True
                                End If
                            End If
                        End If
                    End If
                End If
            End If

            If Not MyCubeName = "*" Then
                If Not MyCubeName = "" Then
                    If Not MyCubeName.ToUpper.Equals(mvarCubeName.ToUpper) Then
                        If Not mvarCubeElement Is Nothing Then
                            If mvarCubeElement.Attributes.Count > 0 Then
                                If mvarCubeElement.Attributes(0).Name = "name" Then
                                    mvarCubeElement.Attributes(0).Value = MyCubeName
                                    mvarCubeName = MyCubeName
                                    mvarFlag = True
                                End If
                            End If
                        End If
                    End If
                End If
            End If

            If mvarFlag Then
                ProjectDocument.Save(mvarItemFile)
            End If

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Rebuilds the Documents child as a Dashboards element in the same document: all attributes
    ''' move across, each QueryDocument child is converted, and the new element takes the old one's
    ''' place. Children of Documents that are not QueryDocument elements are not carried over.
    ''' </summary>
    Private Sub ConvertDocumentsXmlTreeToDashboardsXmlTree()
        Dim documentsXmlElement As XmlElement = mvarSolutionElement.SelectSingleNode("Documents")
        Dim dashboardsXmlElement As XmlElement
        dashboardsXmlElement = mvarSolutionElement.OwnerDocument.CreateElement("Dashboards")

        ' RemoveAt hands back the removed attribute, so attributes are moved rather than copied
        ' and the loop ends when the old element has none left.
        Do While documentsXmlElement.Attributes.Count > 0
            Dim documentsAttribute As XmlAttribute
            documentsAttribute = documentsXmlElement.Attributes.RemoveAt(0)
            dashboardsXmlElement.Attributes.Append(documentsAttribute)
        Loop

        Dim documentXmlElement As XmlElement
        Dim dashboardXmlElement As XmlElement
        ' Conversion empties each QueryDocument but leaves it a child of Documents, so iterating
        ' the selection is not disturbed.
        For Each node As XmlNode In documentsXmlElement.SelectNodes("QueryDocument")
            documentXmlElement = node
            dashboardXmlElement = ConvertDocumentXmlElementToDashboardXmlElement(documentXmlElement)
            dashboardsXmlElement.AppendChild(dashboardXmlElement)
        Next
        ' ReplaceChild keeps the new element at the old one's position among the solution's
        ' children.
        mvarSolutionElement.ReplaceChild(dashboardsXmlElement, documentsXmlElement)
    End Sub

    ''' <summary>
    ''' Loads an old document file whose root must be QueryDocument, converts that root to a
    ''' dashboard root and saves the result under the new path; the old file is left unchanged. Any
    ''' failure shows a message box and writes no dashboard file, and the caller then goes on to
    ''' load the dashboard from the path regardless.
    ''' </summary>
    Private Sub TranslateDocumentFileToDashboardFile(ByVal documentFilePath As String, ByVal dashboardFilePath As String)
        Dim documentXmlDocument As New XmlDocument
        Try
            documentXmlDocument.XmlResolver = Nothing
            documentXmlDocument.Load(documentFilePath)
            ' A different root name yields Nothing here, and the conversion then throws into the
            ' message box below.
            Dim documentXmlElement As XmlElement = documentXmlDocument.SelectSingleNode("QueryDocument")
            Dim dashboardXmlElement As XmlElement
            dashboardXmlElement = ConvertDocumentXmlElementToDashboardXmlElement(documentXmlElement)
            documentXmlDocument.ReplaceChild(dashboardXmlElement, documentXmlElement)
            documentXmlDocument.Save(dashboardFilePath)
        Catch ex As Exception
            MessageBox.Show("Error converting document/layout to dashboard: " & ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Creates a QueryDashBoard element in the same document, moves every attribute across and
    ''' inserts an empty location attribute as the second one, e.g. name, description becomes name,
    ''' location, description. At least two attributes are required; with fewer the index lookup
    ''' throws. Only groups under QueryDocumentGroups are carried over, converted into a
    ''' QueryDashBoardGroups child.
    ''' </summary>
    Private Function ConvertDocumentXmlElementToDashboardXmlElement(ByRef documentXmlElement As XmlElement) As XmlElement
        Dim dashboardXmlElement As XmlElement
        dashboardXmlElement = documentXmlElement.OwnerDocument.CreateElement("QueryDashBoard")
        Dim documentGroupsXmlElement As XmlElement = documentXmlElement.OwnerDocument.CreateElement("QueryDashBoardGroups")

        Dim attribute As XmlAttribute
        Do While documentXmlElement.Attributes.Count > 0
            attribute = documentXmlElement.Attributes.RemoveAt(0)
            dashboardXmlElement.Attributes.Append(attribute)
        Loop

        Dim locationAttribute As XmlAttribute
        locationAttribute = documentXmlElement.OwnerDocument.CreateAttribute("location")
        Dim secondAttribute As XmlAttribute
        secondAttribute = dashboardXmlElement.Attributes(1)
        ' The location attribute is created with no value.
        dashboardXmlElement.Attributes.InsertBefore(locationAttribute, secondAttribute)

        dashboardXmlElement.AppendChild(documentGroupsXmlElement)

        Dim dashboardGroupXmlElement As XmlElement
        Dim documentGroupXmlElement As XmlElement
        For Each node As XmlNode In documentXmlElement.SelectNodes("QueryDocumentGroups" & "/" & "QueryDocumentGroup")
            documentGroupXmlElement = node
            dashboardGroupXmlElement = ConvertDocumentGroupXmlElementToDashboardGroupXmlElement(documentGroupXmlElement)
            documentGroupsXmlElement.AppendChild(dashboardGroupXmlElement)
        Next

        Return dashboardXmlElement
    End Function

    ''' <summary>
    ''' Moves the group's attributes to a new QueryDashBoardGroup and converts each panel under
    ''' QueryDocumentPanels into a QueryDashBoardPanels child; other children of the group are not
    ''' carried over.
    ''' </summary>
    Private Function ConvertDocumentGroupXmlElementToDashboardGroupXmlElement(ByRef documentGroupXmlElement As XmlElement) As XmlElement
        Dim dashboardGroupXmlElement As XmlElement
        dashboardGroupXmlElement = documentGroupXmlElement.OwnerDocument.CreateElement("QueryDashBoardGroup")
        Dim panelsXmlElement As XmlElement
        panelsXmlElement = documentGroupXmlElement.OwnerDocument.CreateElement("QueryDashBoardPanels")

        Dim attribute As XmlAttribute
        Do While documentGroupXmlElement.Attributes.Count > 0
            attribute = documentGroupXmlElement.Attributes.RemoveAt(0)
            dashboardGroupXmlElement.Attributes.Append(attribute)
        Loop

        dashboardGroupXmlElement.AppendChild(panelsXmlElement)

        Dim dashboardPanelXmlElement As XmlElement
        Dim documentPanelXmlElement As XmlElement
        For Each node As XmlNode In documentGroupXmlElement.SelectNodes("QueryDocumentPanels" & "/" & "QueryDocumentPanel")
            documentPanelXmlElement = node
            dashboardPanelXmlElement = ConvertDocumentPanelXmlElementToDashboardPanelXmlElement(documentPanelXmlElement)
            panelsXmlElement.AppendChild(dashboardPanelXmlElement)
        Next

        Return dashboardGroupXmlElement
    End Function

    ''' <summary>
    ''' Moves the panel's attributes and every child node, unchanged, into a new
    ''' QueryDashBoardPanel, so panel content survives the conversion as it was.
    ''' </summary>
    Private Function ConvertDocumentPanelXmlElementToDashboardPanelXmlElement(ByVal documentPanelXmlElement As XmlElement) As XmlElement
        Dim dashboardPanelXmlElement As XmlElement
        dashboardPanelXmlElement = documentPanelXmlElement.OwnerDocument.CreateElement("QueryDashBoardPanel")

        Dim attribute As XmlAttribute
        Do While documentPanelXmlElement.Attributes.Count > 0
            attribute = documentPanelXmlElement.Attributes.RemoveAt(0)
            dashboardPanelXmlElement.Attributes.Append(attribute)
        Loop

        Dim documentPanelXmlNode As XmlNode
        ' The first child is taken each time because removing it shifts the rest forward; a For
        ' Each over the live ChildNodes list would skip every second node.
        Do While documentPanelXmlElement.ChildNodes.Count > 0
            documentPanelXmlNode = documentPanelXmlElement.ChildNodes(0)
            documentPanelXmlElement.RemoveChild(documentPanelXmlNode)
            dashboardPanelXmlElement.AppendChild(documentPanelXmlNode)
        Loop

        Return dashboardPanelXmlElement
    End Function
End Class
