' Keeps the Client's per-user graph settings, registered table styles and registered projects in
' XML documents, and saves them to disk when they change. ReadGraphSettingsConfiguration finds the
' per-user settings file, then loads it, seeds it or rebuilds it. ReadGraphSettingsXML then caches
' the user's User element and one setting node in fields. When the file already existed and that
' lookup succeeded, the embedded template is also loaded as a second source through the GApp
' methods. The CPGraph2DSettings property builds its collection from these cached nodes on first
' use, and the Register/UnRegister methods edit both the XML and the matching collection.
Option Strict On
Option Explicit On

Imports System.Data.SqlClient
Imports System.Xml
Imports System.Data.OleDb
Imports GarroTix.Orion.Core
Imports GarroTix.Common.Files
Imports GarroTix.Connectors.MSOlap80.ErrorInfo
Imports GarroTix.Utility
Imports GarroTix.Connectors.MSOlap80.AdomdInterop

Partial Public Class Client

#Region " Constants "

#End Region

#Region " Declarations "

#End Region

#Region " PUBLIC: Properties "

    ''' <summary>
    ''' Adds a named QueryTableStyle element to the registered table styles document and saves the
    ''' whole document. The element is wrapped in a QueryTableSetting, which is returned and added
    ''' to TableStyles only when it reports a valid document. Every failure returns Nothing rather
    ''' than throwing.
    ''' </summary>
    Public Function RegisterTableStyle(ByVal MyItemName As String, ByVal MyInnerXML As String) As QueryTableSetting
        Try
            Dim NewNode As XmlElement

            Dim NewRegisteredTableStyle As QueryTableSetting

            ' Each guard returns Nothing before the document is touched. Because of the Count
            ' check, a style can only be registered when at least one table style is already
            ' loaded.
            If Me.TableStyles Is Nothing Then
                Return Nothing
            End If

            If Me.TableStyles.Count < 1 Then
                Return Nothing
            End If

            If mvarRegisteredTableStylesUserNode Is Nothing Then
                Return Nothing
            End If

            If mvarRegisteredTableStylesNode Is Nothing Then
                Return Nothing
            End If

            NewNode = mvarRegisteredTableStylesDocument.CreateElement("QueryTableStyle")
            NewNode.SetAttribute("name", MyItemName)
            ' Assigning InnerXml parses the string, so malformed markup throws here and is caught
            ' before anything is appended.
            NewNode.InnerXml = MyInnerXML

            mvarRegisteredTableStylesNode.AppendChild(NewNode)
            ' The element is appended and the file saved before the validity check below. A style
            ' that fails IsValidDocument is therefore still in the document and on disk, but is
            ' not in TableStyles.
            mvarRegisteredTableStylesDocument.Save(mvarRegisteredTableStylesFileName)

            NewRegisteredTableStyle = New QueryTableSetting(mvarRegisteredTableStylesDocument, NewNode, mvarRegisteredTableStylesFileName)

            If NewRegisteredTableStyle.IsValidDocument Then
                mvarTableStyles.Add(NewRegisteredTableStyle)
                Return NewRegisteredTableStyle
            Else
                Return Nothing
            End If

        Catch ex As Exception
            ' Catches failures from parsing, saving or building the setting alike, so callers only
            ' ever see Nothing.
            Return Nothing
        End Try
    End Function

    Private Function GetDefaultGraphSettingsInnerXML() As String

        ' The embedded resource is the template used both to rebuild the per-user entry and as the
        ' GApp second source.
        Return My.Resources.CPGraph2DSettingsDefault

    End Function

    ''' <summary>
    ''' A document without Root/Users is replaced by the template. Otherwise only the current
    ''' user's entry is replaced by the template one, and other users' entries are kept. Save
    ''' then overwrites the per-user file.
    ''' </summary>
    Private Sub CreateGraphSettingsConfigurationFile(ByRef myXMLDoc As CubePlayerXmlDocument)

        Try
            Dim myXMLTemp As String
            Dim nNewUserNode As XmlNode

            myXMLTemp = Me.GetDefaultGraphSettingsInnerXML
            ReplaceCurrentUserEntry(myXMLDoc, myXMLTemp, mvarRegisteredGraphSettingsUserNode)
            ' SelectSingleNode returns the first User under Root/Users in document order. Its
            ' attributes are overwritten with the upper-cased identity because
            ' ReadGraphSettingsXML matches only upper-cased values. If that User lacks a name or
            ' account attribute, the Nothing lookup throws and the file is not saved.
            nNewUserNode = myXMLDoc.SelectSingleNode("Root/Users/User")

            nNewUserNode.Attributes("name").Value = mvarUserName.ToUpper
            nNewUserNode.Attributes("account").Value = mvarAccountName.ToUpper

            ' A failed save is swallowed. The caller's following ReadGraphSettingsXML works on the
            ' in-memory document either way.
            myXMLDoc.Save(mvarRegisteredGraphSettingsFileName)

        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Loads the template into the shared myXMLDocAppGraph field, which
    ''' ReadGraphSettingsConfiguration passes straight to ReadGraphSettingsXMLGApp. The attribute
    ''' writes below change the first User of the per-user document passed in, only in memory, and
    ''' nothing is saved here.
    ''' </summary>
    Private Sub CreateGraphSettingsConfigurationFileGApp(ByRef myXMLDoc As CubePlayerXmlDocument)

        Try

            ' myXMLAppGraph and myXMLDocAppGraph are class fields, so this call must come before
            ' ReadGraphSettingsXMLGApp reads them.
            myXMLAppGraph = Me.GetDefaultGraphSettingsInnerXML
            myXMLDocAppGraph.LoadXml(myXMLAppGraph)
            Dim nNewUserNode As XmlNode
            nNewUserNode = myXMLDoc.SelectSingleNode("Root/Users/User")

            nNewUserNode.Attributes("name").Value = mvarUserName.ToUpper
            nNewUserNode.Attributes("account").Value = mvarAccountName.ToUpper

        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' The per-user file is RootFolder plus the constant file name. If that file exists but
    ''' holds no entry for this user, one is built from the template and read again. If it is
    ''' missing, a copy beside the assembly seeds it; without one, it is built from the
    ''' template. Every failure is swallowed, so callers must check the node fields for Nothing.
    ''' </summary>
    Private Sub ReadGraphSettingsConfiguration()
        ' The loaded document is local. Only the nodes cached by ReadGraphSettingsXML keep a
        ' reference to it afterwards.
        Dim myXMLDoc As New CubePlayerXmlDocument

        Try
            Dim sTemp As String
            Dim nPos As Integer

            ' With RootFolder "R", the path becomes "R\" followed by the constant file name. The
            ' result is stored for SaveGraphSettingsDocument and
            ' CreateGraphSettingsConfigurationFile.
            sTemp = Me.RootFolder
            sTemp = sTemp & "\"
            sTemp = sTemp & REGISTERED_GRAPH_SETTINGS_CONFIGURATION_FILENAME
            mvarRegisteredGraphSettingsFileName = sTemp

            If System.IO.File.Exists(mvarRegisteredGraphSettingsFileName) Then
                myXMLDoc.Load(mvarRegisteredGraphSettingsFileName)

                ' A False result means no User entry or no setting matched the current identity,
                ' so the entry is rebuilt from the template and read again. A True result also
                ' loads the template as the GApp source, which is the only path that sets the GApp
                ' fields.
                If Me.ReadGraphSettingsXML(myXMLDoc) = False Then
                    Me.CreateGraphSettingsConfigurationFile(myXMLDoc)
                    Me.ReadGraphSettingsXML(myXMLDoc)
                Else
                    Me.CreateGraphSettingsConfigurationFileGApp(myXMLDoc)
                    Me.ReadGraphSettingsXMLGApp(myXMLDocAppGraph)
                End If

            Else

                sTemp = System.Reflection.Assembly.GetExecutingAssembly.CodeBase
                nPos = sTemp.LastIndexOf("///")
                If nPos > 0 Then
                    sTemp = sTemp.Substring(nPos + 3)
                Else
                    nPos = sTemp.LastIndexOf("//")
                    If nPos > 0 Then
                        sTemp = sTemp.Substring(nPos + 2)
                    End If
                End If
                sTemp = GarroTix.Common.Files.Filenames.FolderName(sTemp)
                sTemp = sTemp & "\RegisteredGraphSetings.spm-cfg"

                If System.IO.File.Exists(sTemp) Then
                    ' File.Copy is called without overwrite, which this branch allows because the
                    ' per-user file was just found missing. A copy made in between throws and is
                    ' swallowed like every other failure here.
                    System.IO.File.Copy(sTemp, mvarRegisteredGraphSettingsFileName)
                    myXMLDoc.Load(mvarRegisteredGraphSettingsFileName)
                    ' The seeded copy is read as the user's file. This branch and the one below
                    ' never load the GApp template, so CPGraph2DSettings skips its merge pass
                    ' after them.
                    If Me.ReadGraphSettingsXML(myXMLDoc) = False Then
                        Me.CreateGraphSettingsConfigurationFile(myXMLDoc)
                        Me.ReadGraphSettingsXML(myXMLDoc)
                    End If
                Else
                    Me.CreateGraphSettingsConfigurationFile(myXMLDoc)
                    Me.ReadGraphSettingsXML(myXMLDoc)
                End If

            End If

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' True only when both the User element and a setting under it are found.
    ''' </summary>
    Private Function ReadGraphSettingsXML(ByRef XMLData As CubePlayerXmlDocument) As Boolean

        ' Matching is exact on the upper-cased user and account names, passed through
        ' QueryBase.XPathStringLiteral. Entries written with other casing are therefore not found.
        mvarRegisteredGraphSettingsUserNode = XMLData.SelectSingleNode(String.Format("Root/Users/User[@{0}={1} and @{2}={3}]", _
                                                                    "name", _
                                                                    QueryBase.XPathStringLiteral(mvarUserName.ToUpper), _
                                                                    "account", _
                                                                    QueryBase.XPathStringLiteral(mvarAccountName.ToUpper)))

        ' Prefers the CPGraph2DSetting whose name attribute is exactly "DEFAULT". If there is
        ' none, the XPath position [1] below selects the user's first setting. The field then
        ' holds a setting element, until CPGraph2DSettings replaces it with the user's first
        ' child.
        mvarRegisteredGraphSettingsNode = XMLData.SelectSingleNode(String.Format("Root/Users/User[@{0}={1} and @{2}={3}]/CPGraph2DSettings/CPGraph2DSetting[@{4}='DEFAULT']", _
                                                                    "name", _
                                                                    QueryBase.XPathStringLiteral(mvarUserName.ToUpper), _
                                                                    "account", _
                                                                    QueryBase.XPathStringLiteral(mvarAccountName.ToUpper), _
                                                                    "name"))

        If mvarRegisteredGraphSettingsNode Is Nothing Then
            mvarRegisteredGraphSettingsNode = XMLData.SelectSingleNode(String.Format("Root/Users/User[@{0}={1} and @{2}={3}]/CPGraph2DSettings/CPGraph2DSetting[1]", _
                                                                    "name", _
                                                                    QueryBase.XPathStringLiteral(mvarUserName.ToUpper), _
                                                                    "account", _
                                                                    QueryBase.XPathStringLiteral(mvarAccountName.ToUpper)))
        End If

        If mvarRegisteredGraphSettingsUserNode Is Nothing Or mvarRegisteredGraphSettingsNode Is Nothing Then
            Return False
        Else
            Return True
        End If

    End Function

    ''' <summary>
    ''' Reads the template document as a second settings source. It keeps the document and caches
    ''' its User entry and DEFAULT setting in the GApp fields, which the merge pass of
    ''' CPGraph2DSettings reads.
    ''' </summary>
    Private Function ReadGraphSettingsXMLGApp(ByRef XMLData As CubePlayerXmlDocument) As Boolean

        mvarRegisteredGraphStylesDocumentGApp = XMLData

        mvarRegisteredGraphStylesUserNodeGApp = XMLData.SelectSingleNode(String.Format("Root/Users/User[@{0}='{1}' and @{2}='{3}']", _
                                                                    "name", _
                                                                    "", _
                                                                    "account", _
                                                                    ""))

        mvarRegisteredGraphStylesNodeGApp = XMLData.SelectSingleNode(String.Format("Root/Users/User[@{0}='{1}' and @{2}='{3}']/CPGraph2DSettings/CPGraph2DSetting[@{4}='DEFAULT']", _
                                                                    "name", _
                                                                    "", _
                                                                    "account", _
                                                                    "", _
                                                                    "name"))

        If mvarRegisteredGraphStylesUserNodeGApp Is Nothing Then
            mvarRegisteredGraphStylesUserNodeGApp = XMLData.SelectSingleNode(String.Format("Root/Users/User[@{0}='{1}' and @{2}='{3}']/CPGraph2DSettings/CPGraph2DSetting[0]", _
                                                                    "name", _
                                                                    mvarUserName.ToUpper, _
                                                                    "account", _
                                                                    mvarAccountName.ToUpper))
        End If

        If mvarRegisteredGraphSettingsUserNode Is Nothing Or mvarRegisteredGraphSettingsNode Is Nothing Then
            Return False
        Else
            Return True
        End If

    End Function

    ''' <summary>
    ''' The DEFAULT setting, matched case-insensitively, can never be removed. The element is
    ''' removed from mvarRegisteredGraphSettingsNode, so it must be a direct child of that node.
    ''' Otherwise XmlNode.RemoveChild throws, and the method returns False with the collection
    ''' unchanged.
    ''' </summary>
    Public Function UnRegisterGraphSettings(ByRef MyCPGraph2DSetting As CPGraph2DSetting) As Boolean
        Try
            If MyCPGraph2DSetting.ItemName.ToUpper.Equals("DEFAULT") Then
                Return False
            End If

            If MyCPGraph2DSetting.ItemRoot Is Nothing Then
                Return False
            End If

            mvarRegisteredGraphSettingsNode.RemoveChild(MyCPGraph2DSetting.ItemRoot)
            ' The XML is changed and saved before the collection. If the collection then becomes
            ' empty, the next CPGraph2DSettings access loads the items again from the XML.
            Me.SaveGraphSettingsDocument()
            Me.CPGraph2DSettings.Remove(MyCPGraph2DSetting)

            Return True

        Catch ex As Exception

        End Try

        Return False

    End Function

    ''' <summary>
    ''' Reading CPGraph2DSettings first triggers the lazy load, which points
    ''' mvarRegisteredGraphSettingsNode at the user's settings container before the new element is
    ''' appended to it. The new element has only a name attribute and no content. It is not saved to
    ''' disk here, so callers use SaveGraphSettingsDocument for that.
    ''' </summary>
    Public Function RegisterGraphSettings(ByVal MyItemName As String) As CPGraph2DSetting
        Try
            Dim NewNode As XmlElement
            Dim NewRegisteredCPGraph2DSetting As CPGraph2DSetting

            If Me.CPGraph2DSettings Is Nothing Then
                Return Nothing
            End If

            If Me.CPGraph2DSettings.Count < 1 Then
                Return Nothing
            End If

            If mvarRegisteredGraphSettingsUserNode Is Nothing Then
                Return Nothing
            End If

            If mvarRegisteredGraphSettingsNode Is Nothing Then
                Return Nothing
            End If

            ' The element name comes from the CPGraph2DSetting class name, the same name the
            ' CPGraph2DSettings loader filters on, so the new element is read back on a reload.
            NewNode = mvarRegisteredGraphSettingsDocument.CreateElement(GetType(CPGraph2DSetting).Name)
            NewNode.SetAttribute("name", MyItemName)

            mvarRegisteredGraphSettingsNode.AppendChild(NewNode)
            NewRegisteredCPGraph2DSetting = New CPGraph2DSetting(Me, NewNode)

            If Not NewRegisteredCPGraph2DSetting.ItemName = "" Then
                mvarCPGraph2DSettings.Add(NewRegisteredCPGraph2DSetting, True)
                Return NewRegisteredCPGraph2DSetting
            Else
                Return Nothing
            End If

        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Unlike the single-argument overload, this one checks for loaded table styles instead of
    ''' graph settings, and it reports exceptions through Ostalo.E. An empty ItemName, or any
    ''' failure, falls through to Nothing.
    ''' </summary>
    Public Function RegisterGraphSettings(ByVal MyItemName As String, ByVal MyInnerXML As String) As CPGraph2DSetting
        Try
            Dim NewNode As XmlElement
            Dim NewRegisteredCPGraph2DSetting As CPGraph2DSetting

            If Me.TableStyles Is Nothing Then Return Nothing
            If Me.TableStyles.Count < 1 Then Return Nothing
            If mvarRegisteredGraphSettingsUserNode Is Nothing Then Return Nothing
            If mvarRegisteredGraphSettingsNode Is Nothing Then Return Nothing
            ' When no settings document is cached, the owner document of the settings node is
            ' used. If that owner is not a CubePlayerXmlDocument, the CType throws and the catch
            ' below reports it.
            If mvarRegisteredGraphSettingsDocument Is Nothing Then mvarRegisteredGraphSettingsDocument = CType(mvarRegisteredGraphSettingsNode.OwnerDocument, CubePlayerXmlDocument)

            NewNode = mvarRegisteredGraphSettingsDocument.CreateElement(GetType(CPGraph2DSetting).Name)
            NewNode.SetAttribute("name", MyItemName)
            NewNode.InnerXml = MyInnerXML
            mvarRegisteredGraphSettingsNode.AppendChild(NewNode)
            NewRegisteredCPGraph2DSetting = New CPGraph2DSetting(Me, NewNode)

            If Not NewRegisteredCPGraph2DSetting.ItemName = "" Then
                mvarCPGraph2DSettings.Add(NewRegisteredCPGraph2DSetting, True)
                Return NewRegisteredCPGraph2DSetting
            End If
        Catch ex As Exception
            Ostalo.E(ex)
        End Try

        Return Nothing
    End Function

    ''' <summary>
    ''' Returns the first setting whose IsDefault is True. The loop variable is declared outside the
    ''' loop, so when no item is default it keeps the last item enumerated. An empty or missing
    ''' collection gives Nothing.
    ''' </summary>
    Public ReadOnly Property DefaultCPGraph2DSetting() As CPGraph2DSetting
        Get
            Dim MyCPGraph2DSetting As CPGraph2DSetting = Nothing
            If Not Me.CPGraph2DSettings Is Nothing AndAlso Me.CPGraph2DSettings.Count > 0 Then
                For Each MyCPGraph2DSetting In Me.CPGraph2DSettings
                    If MyCPGraph2DSetting.IsDefault Then
                        Return MyCPGraph2DSetting
                    End If
                Next
            End If

            Return MyCPGraph2DSetting
        End Get
    End Property

    ''' <summary>
    ''' The collection is filled only while it is empty, so after one successful load later reads
    ''' return the cached items. The first pass reads the user's own settings, and the second adds
    ''' template settings whose names are not already present.
    ''' </summary>
    Public ReadOnly Property CPGraph2DSettings() As CPGraph2DSettings
        Get

            If mvarCPGraph2DSettings Is Nothing Then
                mvarCPGraph2DSettings = New CPGraph2DSettings
            End If

            If mvarCPGraph2DSettings.Count = 0 Then

                If mvarRegisteredGraphSettingsUserNode Is Nothing Then
                    Return mvarCPGraph2DSettings
                End If

                If mvarRegisteredGraphSettingsUserNode.ChildNodes Is Nothing Then
                    Return mvarCPGraph2DSettings
                End If

                If mvarRegisteredGraphSettingsNode.ChildNodes.Count <= 0 Then
                    Return mvarCPGraph2DSettings
                End If

                ' Moves the field from the setting element chosen by ReadGraphSettingsXML to the
                ' user's first child, the CPGraph2DSettings container. Register and UnRegister
                ' work on this container afterwards.
                mvarRegisteredGraphSettingsNode = mvarRegisteredGraphSettingsUserNode.ChildNodes(0)

                If mvarRegisteredGraphSettingsNode.ChildNodes Is Nothing Then
                    Return mvarCPGraph2DSettings
                End If

                If mvarRegisteredGraphSettingsNode.ChildNodes.Count <= 0 Then
                    Return mvarCPGraph2DSettings
                End If

                Dim nItemNode As XmlNode
                Dim NewCPGraph2DSetting As CPGraph2DSetting
                Dim nPos As Integer
                ' An item is loaded only if its element name is the class name and its first
                ' attribute is "name". A name attribute in any other position causes the element
                ' to be skipped.
                For Each nItemNode In mvarRegisteredGraphSettingsNode

                    If nItemNode.Name = GetType(CPGraph2DSetting).Name Then
                        If nItemNode.Attributes.Count > 0 Then
                            If nItemNode.Attributes.Item(0).Name = "name" Then
                                If nItemNode.InnerXml.ToUpper.Contains("TRANSPARENT") Then
                                    nPos = 0
                                End If
                                NewCPGraph2DSetting = New CPGraph2DSetting(Me, CType(nItemNode, XmlElement))
                                If Not NewCPGraph2DSetting.ItemName = "" Then
                                    mvarCPGraph2DSettings.Add(NewCPGraph2DSetting, True)
                                End If
                            End If
                        End If
                    End If

                Next

                ' Any early return from here on keeps the first-pass items. This happens, for
                ' example, when ReadGraphSettingsXMLGApp never ran and the GApp user node is
                ' Nothing.
                If mvarRegisteredGraphStylesUserNodeGApp Is Nothing Then
                    Return mvarCPGraph2DSettings
                End If

                If mvarRegisteredGraphStylesUserNodeGApp.ChildNodes Is Nothing Then
                    Return mvarCPGraph2DSettings
                End If

                If mvarRegisteredGraphStylesUserNodeGApp.ChildNodes.Count <= 0 Then
                    Return mvarCPGraph2DSettings
                End If

                mvarRegisteredGraphStylesNodeGApp = mvarRegisteredGraphStylesUserNodeGApp.ChildNodes(0)

                If mvarRegisteredGraphStylesNodeGApp.ChildNodes Is Nothing Then
                    Return mvarCPGraph2DSettings
                End If

                If mvarRegisteredGraphStylesNodeGApp.ChildNodes.Count <= 0 Then
                    Return mvarCPGraph2DSettings
                End If

                Dim nItemNode1 As XmlNode
                For Each nItemNode1 In mvarRegisteredGraphStylesNodeGApp

                    If nItemNode1.Name = GetType(CPGraph2DSetting).Name Then
                        If nItemNode1.Attributes.Count > 0 Then
                            If nItemNode1.Attributes.Item(0).Name = "name" Then
                                NewCPGraph2DSetting = New CPGraph2DSetting(Me, CType(nItemNode1, XmlElement))
                                If Not NewCPGraph2DSetting.ItemName = "" Then
                                    Dim bItemExists As Boolean = False
                                    Dim MyCPGraph2DSetting As CPGraph2DSetting
                                    ' The comparison is a linear, case-sensitive name match, so a
                                    ' user setting hides a template setting with the same name.
                                    ' Template items stay attached to the template document, so
                                    ' saving the per-user file does not write them.
                                    For Each MyCPGraph2DSetting In mvarCPGraph2DSettings
                                        If MyCPGraph2DSetting.ItemName = NewCPGraph2DSetting.ItemName Then
                                            bItemExists = True
                                            Exit For
                                        End If
                                    Next
                                    If bItemExists = False Then
                                        mvarCPGraph2DSettings.Add(NewCPGraph2DSetting, True)
                                    End If
                                End If
                            End If
                        End If
                    End If

                Next

            End If

            Return mvarCPGraph2DSettings

        End Get
    End Property

    ''' <summary>
    ''' Writes the cached settings document to the per-user path found by
    ''' ReadGraphSettingsConfiguration. It does nothing if no document is cached, and save failures
    ''' are swallowed.
    ''' </summary>
    Friend Sub SaveGraphSettingsDocument()

        Try
            If Me.GraphSettingsDocument Is Nothing Then Exit Sub

            Me.GraphSettingsDocument.Save(mvarRegisteredGraphSettingsFileName)

        Catch ex As Exception
        End Try

    End Sub

#End Region

#Region " PUBLIC: Functions "

    ''' <summary>
    ''' Each accessor in this region returns its field directly, without loading anything, so it may
    ''' be Nothing.
    ''' </summary>
    Public ReadOnly Property ProjectDocument() As CubePlayerXmlDocument
        Get
            Return mvarRegisteredProjectsDocument
        End Get
    End Property

    Public ReadOnly Property StaticReportsDocument() As CubePlayerXmlDocument
        Get
            Return mvarRegisteredStaticReportsDocument
        End Get
    End Property

    Public ReadOnly Property GraphSettingsDocument() As CubePlayerXmlDocument
        Get
            Return mvarRegisteredGraphSettingsDocument
        End Get
    End Property

    Public ReadOnly Property QueryDynamicDocumentsDocument() As CubePlayerXmlDocument
        Get
            Return mvarRegisteredDynamicDocumentsDocument
        End Get
    End Property

    Public ReadOnly Property ProjectFileName() As String
        Get
            Return mvarRegisteredProjectsFileName
        End Get
    End Property

    Public ReadOnly Property ProjectsNode() As XmlNode
        Get
            Return mvarRegisteredProjectsNode
        End Get
    End Property

    ''' <summary>
    ''' Writes a new project file containing a UTF-16 declaration, a Project root element and an
    ''' empty Solutions element. For MyName "CPRec2" the file is
    ''' WorkspaceDirectory\CPRec2\CPRec2.project-cfg. CreateDirectory does nothing when the folder
    ''' already exists.
    ''' </summary>
    Private Function CreateLastProject(ByVal MyName As String) As Project

        Try

            Dim NewProjectNode As XmlElement
            Dim NewSolutionsNode As XmlElement
            Dim MyXMLDec As XmlDeclaration
            Dim MyXMLDoc As New CubePlayerXmlDocument

            MyXMLDec = MyXMLDoc.CreateXmlDeclaration("1.0", "UTF-16", "")
            NewProjectNode = MyXMLDoc.CreateElement("Project")
            NewProjectNode.SetAttribute("name", MyName)
            NewProjectNode.SetAttribute("location", Me.WorkspaceDirectory & "\" & MyName)
            NewProjectNode.SetAttribute("description", String.Empty)
            MyXMLDoc.AppendChild(NewProjectNode)
            ' The declaration is inserted before the root element that is already in place.
            ' XmlDocument.Save uses the declared encoding, so the file is written as UTF-16.
            MyXMLDoc.InsertBefore(MyXMLDec, NewProjectNode)

            NewSolutionsNode = MyXMLDoc.CreateElement("Solutions")
            NewProjectNode.AppendChild(NewSolutionsNode)

            IO.Directory.CreateDirectory(Me.WorkspaceDirectory & "\" & MyName)
            MyXMLDoc.Save(Me.WorkspaceDirectory & "\" & MyName & "\" & MyName & ".project-cfg")

            ' The project is built from the file just saved. If it is not a valid document,
            ' Nothing is returned, and the folder and file stay on disk.
            Dim MyNewProject As New Project(Me, Me.WorkspaceDirectory & "\" & MyName & "\" & MyName & ".project-cfg")

            If MyNewProject.IsValidDocument Then
                Return MyNewProject
            Else
                Return Nothing
            End If

        Catch ex As Exception

        End Try

        Return Nothing

    End Function

    ''' <summary>
    ''' MyPath must be a folder that holds a project file named after the folder. For example,
    ''' "...\Sales" needs "...\Sales\Sales.project-cfg". That project must load as valid and have at
    ''' least one solution, or False is returned without creating anything.
    ''' </summary>
    Public Function RegisterLastWorkspace(ByVal MyPath As String) As Boolean
        Dim myRegistered As Boolean = False
        Try

            Dim di As New IO.DirectoryInfo(MyPath)
            If Not di.Exists Then Return myRegistered

            Dim sLastPCFGFilePath As String = String.Concat(di.FullName, "\", di.Name, ".project-cfg")
            If String.IsNullOrEmpty(sLastPCFGFilePath) Then Return myRegistered

            If Not IO.File.Exists(sLastPCFGFilePath) Then Return myRegistered

            Dim myProject As New Project(Me, sLastPCFGFilePath)
            If Not myProject.IsValidDocument Then Return myRegistered

            If myProject.Solutions Is Nothing Then Return myRegistered
            If myProject.Solutions.Count <= 0 Then Return myRegistered

            Dim myProjectName As String = "CPRec"
            Dim sNumValString As String = String.Empty

            ' When no projects are loaded, the name stays "CPRec" and no existing folder is
            ' checked.
            If Not mvarProjects Is Nothing Then

                ' Tries CPRec, then CPRec1, CPRec2 and so on, skipping names of registered
                ' projects (ordinal, case-sensitive match) and folders already in
                ' WorkspaceDirectory. With CPRec and CPRec1 taken, I=3 tests CPRec2 and exits.
                For I As Integer = 1 To 10000
                    Dim myExistenceFlag As Boolean = False
                    For Each mp As Project In mvarProjects
                        If mp.ItemName.Equals(myProjectName) Then
                            myExistenceFlag = True
                            Exit For
                        End If
                    Next

                    If myExistenceFlag OrElse IO.Directory.Exists(String.Concat(WorkspaceDirectory, "\", myProjectName)) Then
                    Else
                        Exit For
                    End If
                    myProjectName = String.Concat("CPRec", I.ToString)
                Next
            End If

            Dim newRegisteredProject As Project = Nothing

            ' A fresh project with the chosen name is created on disk first. The source project is
            ' then cloned into it, and the result is registered only if the clone succeeds.
            newRegisteredProject = CreateLastProject(myProjectName)
            If newRegisteredProject Is Nothing Then Return myRegistered

            If newRegisteredProject.Clone(myProject, Nothing, False) Then
                If RegisterProject(newRegisteredProject, Nothing) Then
                    myRegistered = True
                End If
            End If

        Catch ex As Exception
            myRegistered = False
        End Try

        Return myRegistered

    End Function

    ''' <summary>
    ''' A project whose ItemName already matches a registered one, compared case-sensitively,
    ''' returns True without adding anything. True therefore means the name is registered, not that
    ''' a new entry was added. MyErrorInfo is never assigned.
    ''' </summary>
    Public Function RegisterProject(ByVal MyProject As Project, ByRef MyErrorInfo As VirtualErrorInfoBase) As Boolean
        Try
            Dim NewRegisteredProjectNode As XmlElement
            Dim MyTestProject As Project

            If mvarProjects IsNot Nothing AndAlso mvarProjects.Count > 0 Then
                For Each MyTestProject In mvarProjects
                    If MyTestProject.ItemName.Equals(MyProject.ItemName) Then
                        Return True
                    End If
                Next
            End If

            NewRegisteredProjectNode = mvarRegisteredProjectsDocument.CreateElement("Project")
            NewRegisteredProjectNode.SetAttribute("name", MyProject.ItemName)
            NewRegisteredProjectNode.SetAttribute("location", MyProject.ItemLocation)
            NewRegisteredProjectNode.SetAttribute("description", MyProject.ItemDescription)
            ' The registry file is saved after each append. The new element is then stored on the
            ' project, so UnRegisterProject can remove it later.
            mvarRegisteredProjectsNode.AppendChild(NewRegisteredProjectNode)
            mvarRegisteredProjectsDocument.Save(mvarRegisteredProjectsFileName)

            MyProject.ClientSolutionElement = NewRegisteredProjectNode
            Me.Projects.Add(MyProject)

            Return True

        Catch ex As Exception
        End Try

        Return False

    End Function

    ''' <summary>
    ''' The argument must carry a ClientSolutionElement, but the element removed belongs to the
    ''' registered project whose ItemName matches, not necessarily to the argument. An unknown name,
    ''' or an empty or missing Projects collection, returns False.
    ''' </summary>
    Public Function UnRegisterProject(ByVal MyProject As Project, ByRef MyErrorInfo As VirtualErrorInfoBase) As Boolean

        If MyProject.ClientSolutionElement Is Nothing Then
            Return False
        End If

        If mvarProjects Is Nothing Then
            Return False
        End If

        If mvarProjects.Count <= 0 Then
            Return False
        End If

        Dim IsRegisteredProject As Boolean = False
        Dim MyTestProject As Project = Nothing

        Dim TestProject As Project
        For Each TestProject In mvarProjects
            If TestProject.ItemName = MyProject.ItemName Then
                IsRegisteredProject = True
                MyTestProject = TestProject
                Exit For
            End If
        Next

        ' Only the removal and save are guarded. An exception there returns False, and the
        ' document may already be changed when the save is the step that failed.
        Try
            If IsRegisteredProject Then
                mvarRegisteredProjectsNode.RemoveChild(MyTestProject.ClientSolutionElement)
                mvarRegisteredProjectsDocument.Save(mvarRegisteredProjectsFileName)
                Me.Projects.Remove(MyTestProject)
                Return True
            End If
        Catch ex As Exception
            Return False
        End Try

        Return False

    End Function

#End Region

End Class
