' Keeps a per-user XML file under the Personal folder that lists registered report servers, each
' as a Server element with DisplayName and Url CDATA children under Root/Servers. The constructor
' builds the paths, makes sure the folder exists, and either loads the existing file or writes a
' new empty file and loads that. Loading keeps the parsed document, plus the first child of Root
' as the node that later edits append to or rebuild. The Servers property fills an in-memory
' collection from that node while the collection is empty. The register, unregister, rename and
' update methods change the XML (and, except UpdateServer, the collection), then save the whole
' document back to the same file.
Option Explicit On

Imports System.Xml

Imports GarroTix.Connectors
Imports GarroTix.ReportingServices.ObjectModel
Imports GarroTix.ReportingServices.ReportingServices2005
Imports Garrotix.Orion.Core

Namespace GarroTix.CubePlayer.Viewer
Public Class ReportClient

#Region "Private Variables"

    ''' <summary>
    ''' Full path of the XML file, set once in the constructor and used by every save and read in
    ''' this class.
    ''' </summary>
    Private mvarSchedularFileName As String
    Private mvarPersonalFolder As String
    Private mvarRootFolder As String
    ''' <summary>
    ''' In-memory list of servers; register, unregister and rename keep it in step with the children
    ''' of mvarCategoriesNode.
    ''' </summary>
    Private mvarServers As GarroTix.ReportingServices.ObjectModel.Servers
    ''' <summary>
    ''' Parsed file, replaced on each ReadSchedularXML call; stays Nothing if the file could not be
    ''' read or was empty.
    ''' </summary>
    Private mvarDocument As CubePlayerXmlDocument
    ''' <summary>
    ''' First child of the Root element, which is Servers in a file this class writes; stays Nothing
    ''' when Root is missing or has no children, and the edit methods then fail into their Catch
    ''' blocks.
    ''' </summary>
    Private mvarCategoriesNode As XmlNode

#End Region

#Region "Constructors"

    Public Sub New()
        mvarPersonalFolder = Environment.GetFolderPath(Environment.SpecialFolder.Personal)
        ' For example,
        ' Documents\GarroTix.CubePlayer\MyReportingServices\CPReportingServices.spm-cfg.
        mvarRootFolder = mvarPersonalFolder & "\GarroTix.CubePlayer\MyReportingServices"

        mvarSchedularFileName = mvarRootFolder & "\CPReportingServices.spm-cfg"
        mvarServers = New GarroTix.ReportingServices.ObjectModel.Servers()

        ' Must run after the path fields are set, since it reads both mvarRootFolder and
        ' mvarSchedularFileName.
        InitailiseWorkingDirectories()
    End Sub

#End Region

#Region "Private Methods"

    ''' <summary>
    ''' Only a missing file, or one that fails to parse, leads to a new file being written; a read
    ''' error or empty content leaves mvarDocument and mvarCategoriesNode as Nothing.
    ''' </summary>
    Private Sub InitailiseWorkingDirectories()
        Dim myDirectory As System.IO.DirectoryInfo = New System.IO.DirectoryInfo(mvarRootFolder)
        If myDirectory.Exists = False Then myDirectory.Create()

        If System.IO.File.Exists(mvarSchedularFileName) Then
            Dim myErrorInfo As Connectors.MSOlap80.ErrorInfo.VirtualErrorInfoBase = Nothing
            Dim XmlDocument As String = ReadFile(mvarSchedularFileName, myErrorInfo)
            If myErrorInfo Is Nothing AndAlso XmlDocument <> "" Then
                ReadSchedularXML(XmlDocument, myErrorInfo)
                ' A parse failure overwrites the unreadable file with an empty skeleton, so any
                ' servers listed in it are dropped.
                If Not myErrorInfo Is Nothing Then CreateSchedularFile()
            End If

        Else
            CreateSchedularFile()
        End If
    End Sub

    ''' <summary>
    ''' Reading is delegated to XMLHelper.ReadFile; any exception becomes an ApplicationError in
    ''' ErrorInfo and the empty string is returned. ErrorInfo is reset first so callers can test it
    ''' on its own.
    ''' </summary>
    Private Function ReadFile(ByVal Filename As String, ByRef ErrorInfo As Connectors.MSOlap80.ErrorInfo.VirtualErrorInfoBase) As String
        ErrorInfo = Nothing
        Dim XmlStream As System.IO.FileStream = Nothing
        Dim StreamReader As System.IO.StreamReader = Nothing
        Dim fileInfo As System.IO.FileInfo
        Dim XmlDocument As String = ""
        Try
            XmlDocument = Connectors.MSOlap80.AdomdInterop.Solutions.XMLHelper.ReadFile(Filename, Nothing)
        Catch ex As Exception
            ErrorInfo = New Connectors.MSOlap80.ErrorInfo.ApplicationError(Connectors.MSOlap80.ErrorInfo.ErrorTypeEnum.Application, Connectors.MSOlap80.ErrorInfo.ErrorSeverityEnum.Error, ex, Me.GetType.FullName)
        Finally
            If Not StreamReader Is Nothing Then StreamReader.Close()
            If Not XmlStream Is Nothing Then XmlStream.Close()
        End Try
        Return XmlDocument
    End Function

    ''' <summary>
    ''' Writes a file holding only a declaration, Root and an empty Servers element, then reads it
    ''' back through ReadFile and ReadSchedularXML so mvarDocument and mvarCategoriesNode point at
    ''' the new Servers element. Errors land in a local variable and are not passed to the caller.
    ''' </summary>
    Private Sub CreateSchedularFile()
        Dim mvarErrorInfo As Connectors.MSOlap80.ErrorInfo.VirtualErrorInfoBase
        Try
            Dim XmlDeclaration As XmlDeclaration
            Dim MyDocument As CubePlayerXmlDocument = New CubePlayerXmlDocument
            XmlDeclaration = MyDocument.CreateXmlDeclaration("1.0", "UTF-16", "")
            Dim RootElement As XmlElement = MyDocument.CreateElement("Root")
            MyDocument.AppendChild(RootElement)
            ' Inserting before the root makes the declaration the first node of the document.
            MyDocument.InsertBefore(XmlDeclaration, RootElement)
            Dim ServersElement As XmlElement = MyDocument.CreateElement("Servers")
            RootElement.AppendChild(ServersElement)

            ' The False argument truncates any existing file instead of appending to it.
            Dim writer As New System.IO.StreamWriter(mvarSchedularFileName, False, EncodingUtility.GetDefaultCubePlayerEncoding)
            MyDocument.Save(writer)
            If Not writer Is Nothing Then writer.Close()

            mvarErrorInfo = Nothing
            Dim XML As String = ReadFile(mvarSchedularFileName, mvarErrorInfo)
            If mvarErrorInfo Is Nothing Then ReadSchedularXML(XML, mvarErrorInfo)
        Catch ex As Exception
            mvarErrorInfo = New Connectors.MSOlap80.ErrorInfo.ApplicationError(Connectors.MSOlap80.ErrorInfo.ErrorTypeEnum.Application, Connectors.MSOlap80.ErrorInfo.ErrorSeverityEnum.Error, ex, Me.GetType.FullName)
        End Try
    End Sub

    ''' <summary>
    ''' Parses into a fresh document, takes the first Root element and stores its first child as the
    ''' categories node. Exits quietly without setting that node when Root is absent or empty;
    ''' otherwise saves the document back to the file with the CubePlayer encoding.
    ''' </summary>
    Private Sub ReadSchedularXML(ByVal XMLData As String, ByRef MyErrorInfo As Connectors.MSOlap80.ErrorInfo.VirtualErrorInfoBase)
        Dim MyNode As XmlNode
        Try
            mvarDocument = New CubePlayerXmlDocument
            mvarDocument.LoadXml(XMLData)
            Dim Nodelist As XmlNodeList = mvarDocument.GetElementsByTagName("Root")

            If Nodelist.Count <= 0 Then Exit Sub
            MyNode = Nodelist.Item(0)
            If Not MyNode.Name = "Root" Then Exit Sub
            If MyNode.ChildNodes Is Nothing Then Exit Sub
            If MyNode.ChildNodes.Count <= 0 Then Exit Sub
            ' ChildNodes(0) is the first child of any node type; in a file written by
            ' CreateSchedularFile that is the Servers element.
            mvarCategoriesNode = MyNode.ChildNodes(0)

            Dim MyStreamWriter As New System.IO.StreamWriter(mvarSchedularFileName, False, EncodingUtility.GetDefaultCubePlayerEncoding)
            mvarDocument.Save(MyStreamWriter)
            If Not MyStreamWriter Is Nothing Then MyStreamWriter.Close()
        Catch ex As Exception
            MyErrorInfo = New Connectors.MSOlap80.ErrorInfo.ApplicationError(Connectors.MSOlap80.ErrorInfo.ErrorTypeEnum.Application, Connectors.MSOlap80.ErrorInfo.ErrorSeverityEnum.Error, ex, Me.GetType.FullName)
        End Try
    End Sub

#End Region

#Region "Properties"

    Friend ReadOnly Property SchedularFileName() As String
        Get
            Return mvarSchedularFileName
        End Get
    End Property

    Friend ReadOnly Property Document() As CubePlayerXmlDocument
        Get
            Return mvarDocument
        End Get
    End Property

    Public ReadOnly Property RootFolder() As String
        Get
            Return mvarRootFolder
        End Get
    End Property

    ''' <summary>
    ''' Returns the cached collection; while it is empty, each Server element under the categories
    ''' node with both a non-empty DisplayName and a non-empty Url held as CDATA becomes a Server
    ''' object. For example, a DisplayName CDATA of Sales with a Url given as plain text leaves url
    ''' empty and the entry is skipped.
    ''' </summary>
    Public ReadOnly Property Servers() As GarroTix.ReportingServices.ObjectModel.Servers
        Get
            If mvarServers Is Nothing Then

                mvarServers = New GarroTix.ReportingServices.ObjectModel.Servers()
            End If
            ' The fill runs only when Count is 0, so an empty collection is re-read from the XML
            ' on every access, while a non-empty one is never refreshed from the file.
            If mvarServers.Count = 0 Then
                If mvarCategoriesNode Is Nothing Then Return mvarServers
                If mvarCategoriesNode.ChildNodes Is Nothing Then Return mvarServers
                If mvarCategoriesNode.ChildNodes.Count <= 0 Then Return mvarServers
                ' The loop variable is typed XmlElement, so each child node is cast to an element.
                For Each MyNode As XmlElement In mvarCategoriesNode
                    Dim ServerName As String = ""
                    Dim url As String = ""
                    If MyNode.Name.Equals("Server") Then
                        If MyNode.ChildNodes.Count > 0 Then
                            For Each Node As XmlElement In MyNode.ChildNodes
                                Dim MyNodeName As String = Node.Name
                                Select Case MyNodeName
                                    Case "DisplayName"
                                        If Node.ChildNodes Is Nothing Then Continue For
                                        If Node.ChildNodes.Count <= 0 Then Continue For
                                        ' Only a CDATA first child is read; plain text content
                                        ' leaves the value empty.
                                        If Node.ChildNodes(0).GetType Is GetType(XmlCDataSection) Then
                                            ServerName = CType(Node.ChildNodes(0), XmlCDataSection).Value
                                        End If
                                    Case "Url"
                                        If Node.ChildNodes Is Nothing Then Continue For
                                        If Node.ChildNodes.Count <= 0 Then Continue For
                                        If Node.ChildNodes(0).GetType Is GetType(XmlCDataSection) Then
                                            url = CType(Node.ChildNodes(0), XmlCDataSection).Value
                                        End If
                                End Select
                            Next
                        End If
                    End If
                    ' ServerName and url are declared inside the loop, so each Server element
                    ' starts from empty values and needs both to be added.
                    If Not ServerName = "" AndAlso Not url = "" Then
                        Dim MyServer As GarroTix.ReportingServices.ObjectModel.Server = New Server(ServerName, url)
                        mvarServers.Add(MyServer)
                    End If
                Next
            End If
            Return mvarServers
        End Get

    End Property

    ''' <summary>
    ''' Finds the Server element whose DisplayName text equals Oldname (the last match wins if
    ''' several do), overwrites the CDATA of its DisplayName and Url with MyServer.Name and
    ''' MyServer.RegisteredUrl, and saves. Nothing is saved when no element matches, and the
    ''' collection is not touched.
    ''' </summary>
    Public Sub UpdateServer(ByVal MyServer As Server, ByVal Oldname As String)
        Dim MyXmlNodes As XmlNodeList = mvarDocument.DocumentElement.SelectNodes("/Root/Servers/Server")
        Dim ServerNode As XmlNode = Nothing
        For Each Node As XmlNode In MyXmlNodes
            For Each childNode As XmlNode In Node.ChildNodes
                If childNode.Name = "DisplayName" Then
                    If childNode.InnerText = Oldname Then ServerNode = Node
                End If
            Next
        Next

        If Not ServerNode Is Nothing Then
            For Each childNode As XmlNode In ServerNode.ChildNodes
                ' The cast runs for every child before its name is tested, so each child's first
                ' child is taken as a CDATA section.
                Dim MyNode As XmlCDataSection = CType(childNode.ChildNodes(0), XmlCDataSection)
                If childNode.Name = "DisplayName" Then
                    MyNode.Data = MyServer.Name
                End If
                If childNode.Name = "Url" Then
                    MyNode.Data = MyServer.RegisteredUrl
                End If
            Next
            mvarDocument.Save(mvarSchedularFileName)
        End If

    End Sub

    ''' <summary>
    ''' Reading Servers first makes sure the collection is filled from the XML before the duplicate
    ''' check. Names compare case-insensitively, so registering sales when Sales exists returns True
    ''' without writing anything. Otherwise a Server element is appended, the object is added to the
    ''' collection and the file is saved.
    ''' </summary>
    Public Function RegisterCategory(ByRef MyCategory As GarroTix.ReportingServices.ObjectModel.Server, ByRef MyErrorInfo As GarroTix.Connectors.MSOlap80.ErrorInfo.VirtualErrorInfoBase) As Boolean
        If Not Servers Is Nothing Then
            If mvarServers.Count > 0 Then
                For Each ExistingServer As Server In mvarServers
                    If ExistingServer.Name.ToUpper.Equals(MyCategory.Name.ToUpper) Then
                        Return True
                    End If
                Next
            End If
        End If
        Try
            Dim MyCat As XmlElement = mvarDocument.CreateElement("Server")
            mvarCategoriesNode.AppendChild(MyCat)
            Dim Element As XmlElement = mvarDocument.CreateElement("DisplayName")
            MyCat.AppendChild(Element)
            Dim CdataSection As XmlCDataSection = mvarDocument.CreateCDataSection(MyCategory.Name)
            Element.AppendChild(CdataSection)

            Element = mvarDocument.CreateElement("Url")
            MyCat.AppendChild(Element)
            ' This overload stores MyCategory.Url, while UpdateServer and UnRegisterCategory write
            ' RegisteredUrl.
            CdataSection = mvarDocument.CreateCDataSection(MyCategory.Url)
            Element.AppendChild(CdataSection)

            mvarServers.Add(MyCategory)
            mvarDocument.Save(mvarSchedularFileName)

            Return True
        Catch ex As Exception
            MyErrorInfo = New GarroTix.Connectors.MSOlap80.ErrorInfo.ApplicationError(Connectors.MSOlap80.ErrorInfo.ErrorTypeEnum.Application, Connectors.MSOlap80.ErrorInfo.ErrorSeverityEnum.Error, ex, Me.GetType.FullName)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Same duplicate check and append as the other overload, but the Server object is built here
    ''' from the name and URL and handed back through MyServer.
    ''' </summary>
    Public Function RegisterCategory(ByRef MyServer As GarroTix.ReportingServices.ObjectModel.Server, ByVal MyServerName As String, ByVal MyURL As String, ByRef MyErrorInfo As GarroTix.Connectors.MSOlap80.ErrorInfo.VirtualErrorInfoBase) As Boolean
        If Not Servers Is Nothing Then
            If mvarServers.Count > 0 Then
                For Each ExistingServer As Server In mvarServers
                    If ExistingServer.Name.ToUpper.Equals(MyServerName.ToUpper) Then
                        Return True
                    End If
                Next
            End If
        End If
        Try
            Dim MyElement As XmlElement = mvarDocument.CreateElement("Server")
            mvarCategoriesNode.AppendChild(MyElement)
            Dim Element As XmlElement = mvarDocument.CreateElement("DisplayName")
            MyElement.AppendChild(Element)
            Dim CdataSection As XmlCDataSection = mvarDocument.CreateCDataSection(MyServerName)
            Element.AppendChild(CdataSection)

            Element = mvarDocument.CreateElement("Url")
            MyElement.AppendChild(Element)
            CdataSection = mvarDocument.CreateCDataSection(MyURL)
            Element.AppendChild(CdataSection)
            ' The caller's reference is replaced with the same object that goes into the
            ' collection.
            MyServer = Nothing
            MyServer = New Server(MyServerName, MyURL)
            mvarServers.Add(MyServer)
            mvarDocument.Save(mvarSchedularFileName)

            Return True
        Catch ex As Exception
            MyErrorInfo = New GarroTix.Connectors.MSOlap80.ErrorInfo.ApplicationError(Connectors.MSOlap80.ErrorInfo.ErrorTypeEnum.Application, Connectors.MSOlap80.ErrorInfo.ErrorSeverityEnum.Error, ex, Me.GetType.FullName)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Removes the server from the collection, then clears the categories node and rebuilds one
    ''' Server element per remaining entry in collection order before saving. Returns True with no
    ''' change when the collection is empty or was never created.
    ''' </summary>
    Public Function UnRegisterCategory(ByRef MyCategory As Server, ByRef MyErrorInfo As GarroTix.Connectors.MSOlap80.ErrorInfo.VirtualErrorInfoBase) As Boolean
        If mvarServers Is Nothing Then Return True
        If mvarServers.Count <= 0 Then Return True
        Try
            Servers.Remove(MyCategory)
            ' RemoveAll clears child nodes and any attributes of the categories node before the
            ' rebuild.
            mvarCategoriesNode.RemoveAll()
            If mvarServers.Count > 0 Then
                For Index As Integer = 0 To mvarServers.Count - 1
                    Dim MyCat As XmlElement = mvarDocument.CreateElement("Server")
                    mvarCategoriesNode.AppendChild(MyCat)
                    Dim Element As XmlElement = mvarDocument.CreateElement("DisplayName")
                    MyCat.AppendChild(Element)
                    Dim CdataSection As XmlCDataSection = mvarDocument.CreateCDataSection(mvarServers.Item(Index).Name)
                    Element.AppendChild(CdataSection)

                    Element = mvarDocument.CreateElement("Url")
                    MyCat.AppendChild(Element)
                    ' The rebuild writes RegisteredUrl for every entry.
                    CdataSection = mvarDocument.CreateCDataSection(mvarServers.Item(Index).RegisteredUrl)
                    Element.AppendChild(CdataSection)
                Next
            End If
            mvarDocument.Save(mvarSchedularFileName)
            Return True
        Catch ex As Exception
            MyErrorInfo = New GarroTix.Connectors.MSOlap80.ErrorInfo.ApplicationError(Connectors.MSOlap80.ErrorInfo.ErrorTypeEnum.Application, Connectors.MSOlap80.ErrorInfo.ErrorSeverityEnum.Error, ex, Me.GetType.FullName)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Sets the new name on the object, then rebuilds the XML from the collection, so the rename
    ''' reaches the file only when MyCategory is an item of mvarServers. When an exception is caught
    ''' the function falls through and returns the default value, False.
    ''' </summary>
    Public Function RenameCategory(ByRef MyCategory As Server, ByVal MyNewName As String, ByRef MyErrorInfo As GarroTix.Connectors.MSOlap80.ErrorInfo.VirtualErrorInfoBase) As Boolean
        Dim ServerName As String = ""
        Dim URL As String = ""
        Dim ErrorMsg As String = ""
        ' The comparison is case-sensitive, so renaming Sales to sales still rewrites the file.
        If MyCategory.Name.Equals(MyNewName) Then Return True
        Try
            MyCategory.Name = MyNewName
            mvarCategoriesNode.RemoveAll()
            If mvarServers.Count > 0 Then
                For Index As Integer = 0 To mvarServers.Count - 1
                    Dim MyCat As XmlElement = mvarDocument.CreateElement("Server")
                    mvarCategoriesNode.AppendChild(MyCat)
                    Dim Element As XmlElement = mvarDocument.CreateElement("DisplayName")
                    MyCat.AppendChild(Element)
                    Dim CdataSection As XmlCDataSection = mvarDocument.CreateCDataSection(mvarServers.Item(Index).Name)
                    Element.AppendChild(CdataSection)

                    Element = mvarDocument.CreateElement("Url")
                    MyCat.AppendChild(Element)
                    ' This rebuild writes Url for each entry.
                    CdataSection = mvarDocument.CreateCDataSection(mvarServers.Item(Index).Url)
                    Element.AppendChild(CdataSection)
                Next
            End If
            mvarDocument.Save(mvarSchedularFileName)
            Return True
        Catch ex As Exception
            MyErrorInfo = New GarroTix.Connectors.MSOlap80.ErrorInfo.ApplicationError(Connectors.MSOlap80.ErrorInfo.ErrorTypeEnum.Application, Connectors.MSOlap80.ErrorInfo.ErrorSeverityEnum.Error, ex, Me.GetType.FullName)
        End Try
    End Function

#End Region

End Class
End Namespace
