' Keeps a per-user XML registry of servers, databases, cubes and the locally defined measures,
' members, sets, named sets and inner queries under them, and mirrors it in a tree of wrapper
' collections. The constructor locates or creates the file, loads it into one shared document and
' fills the server collection. After that, the level lookups from server down to hierarchy walk
' the path and create any missing XML node on the way. Register, unregister and edit methods
' change the shared document and the matching collection together, then write the whole file.
' Almost every method discards its exceptions and reports failure only as Nothing or False.
Imports Microsoft.AnalysisServices
Imports System.IO
Imports System.IO.IsolatedStorage
Imports System.Xml
Imports GarroTix.Connectors.MSOlap80.ErrorInfo
Imports Garrotix.Orion.Core
Imports GarroTix.Common.Files.Filenames

''' <summary>
''' The XML built here nests Root, RegisteredServers, Server, Databases, Database, Cubes and Cube,
''' and a cube holds MeasureGroups and Dimensions containers. Each entry has a DisplayName child
''' that holds its name as CDATA. The lookups below pass the same names that are written into
''' DisplayName. A hierarchy holds Members and Sets containers, and a measure group holds Measures.
''' </summary>
Friend Class RegisteredClient

    ''' <summary>
    ''' Full path of the registry file under the user's My Documents folder.
    ''' ReadMeasureConfiguration sets it once, and every save uses it, including the direct save in
    ''' ChangeConnection.
    ''' </summary>
    Private mvarMeasuresFileName As String
    ''' <summary>
    ''' The single in-memory document that all new nodes are created from and appended into. It
    ''' stays Nothing if the file could not be read, and each mutating method checks for that before
    ''' it builds nodes.
    ''' </summary>
    Private mvarMeasuresDocument As CubePlayerXmlDocument
    ''' <summary>
    ''' The RegisteredServers element under Root. New Server nodes are appended here, and the server
    ''' collection is filled from its Server children.
    ''' </summary>
    Private mvarMeasuresServersNode As XmlNode
    ''' <summary>
    ''' Collection of server wrappers, created on first use. It is filled from the XML only while it
    ''' is empty, so items that the get-or-create properties add later are kept without a reparse.
    ''' </summary>
    Private mvarRegisteredServers As RegisteredServers

#Region "Constructor"

    Public Sub New()
        ' Order matters: the file must be located and loaded first, because filling the server
        ' collection reads mvarMeasuresServersNode, and only ReadMeasureXML sets that field.
        Me.ReadMeasureConfiguration()
        ' Reading the property fills the server collection from the XML. The default
        ' RegisteredServer property searches that collection and fills it the same way when it
        ' is empty.
        Dim RS As RegisteredServers = Me.RegisteredServers
    End Sub

#End Region

#Region "Measure Configuration - Open, Edit and Save"

    ''' <summary>
    ''' Writes a fresh registry that holds only a declaration, a Root element and an empty
    ''' RegisteredServers element. It then reads the file back through the normal load path, so the
    ''' fields are set the same way as for an existing file. Any exception, such as a folder that
    ''' cannot be written, is discarded and the document stays Nothing.
    ''' </summary>
    Private Sub CreateMeasureConfiguration()
        Try
            Dim MyDeclaration As XmlDeclaration
            Dim MyRoot As Xml.XmlElement
            Dim MyNode As Xml.XmlElement

            ' Create a new XML document
            Dim MyDoc As CubePlayerXmlDocument = New CubePlayerXmlDocument

            ' Create the xml declaration element.
            MyDeclaration = MyDoc.CreateXmlDeclaration("1.0", "UTF-16", "")
            ' Create the root element.
            MyRoot = MyDoc.CreateElement("Root")
            ' Add the root element to the document
            MyDoc.AppendChild(MyRoot)
            ' Add the XML Declaration to the document
            MyDoc.InsertBefore(MyDeclaration, MyRoot)

            ' Add the Registered Servers Section to the document
            MyNode = MyDoc.CreateElement("RegisteredServers")
            MyRoot.AppendChild(MyNode)

            ' Save the Document
            Dim MyStream As New StreamWriter(mvarMeasuresFileName, False, EncodingUtility.GetDefaultCubePlayerEncoding)
            MyDoc.Save(MyStream)
            ' Closing flushes the writer, and the file must be complete before the next lines read
            ' it back.
            If (MyStream Is Nothing) = False Then MyStream.Close()

            Dim MyErrorInfo As VirtualErrorInfoBase = Nothing
            ' The error result is not checked here. An empty string from a failed read makes
            ' LoadXml throw inside ReadMeasureXML, which then keeps an empty document and sets no
            ' servers node.
            Dim MyXML As String = ReadFile(mvarMeasuresFileName, MyErrorInfo)
            ReadMeasureXML(MyXML)

        Catch Ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Chooses the source of the registry in this order: the copy already in the user folder, then
    ''' a copy shipped beside this assembly, which is copied into the user folder, then a newly
    ''' created template. Only the path field is set before the branch is chosen, so all three
    ''' branches share it.
    ''' </summary>
    Private Sub ReadMeasureConfiguration()
        Try
            Dim MyPath As String
            ' Determine CubePlayer User My Documents Folder
            MyPath = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)
            ' The path is joined with backslashes, so it assumes a Windows path. The folder must
            ' exist before File.Copy or the StreamWriter can create the file in it.
            MyPath += "\GarroTix.CubePlayer.Client"

            ' Does the CubePlayer User Folder Exist ?
            ' If not create it.
            Dim MyInfo As DirectoryInfo
            MyInfo = New DirectoryInfo(MyPath)
            If MyInfo.Exists = False Then MyInfo.Create()

            MyPath += "\"
            MyPath += "RegisteredMeasures.spm-cfg"
            ' Example: with My Documents at D:\Docs, the field becomes
            ' D:\Docs\GarroTix.CubePlayer.Client\RegisteredMeasures.spm-cfg.
            mvarMeasuresFileName = MyPath

            ' Does the CubePlayer Local Measure Configuration File Exists?
            ' No, so look for a Measure Configuration File in the folder of this assembly
            ' If yes then copy the file to the location of the CubePlayer User Folder
            ' else create a template.

            If File.Exists(mvarMeasuresFileName) = True Then
                Dim MyErrorInfo As VirtualErrorInfoBase = Nothing
                Dim XMLDocument As String = ReadFile(mvarMeasuresFileName, MyErrorInfo)
                ' A read error or empty content exits without loading and leaves the document and
                ' the servers node Nothing. Every later level lookup then returns Nothing, and
                ' every register call returns False.
                If (MyErrorInfo Is Nothing = False) OrElse (XMLDocument = "") Then Exit Sub
                ReadMeasureXML(XMLDocument)
            Else
                MyPath = System.Reflection.Assembly.GetExecutingAssembly.CodeBase
                ' Look for the last "///" in the string
                Dim I1 As Integer = MyPath.LastIndexOf("///")
                ' The test is I1 > 0 rather than >= 0, so a match at the very start of the string
                ' is not treated as a prefix.
                If I1 > 0 Then
                    ' Strip the extra part of the path returned above
                    MyPath = MyPath.Substring(I1 + 3)
                Else
                    ' Look for the last "//" in the string
                    I1 = MyPath.LastIndexOf("//")
                    If I1 > 0 Then
                        ' Strip the extra part of the path returned above
                        MyPath = MyPath.Substring(I1 + 2)
                    End If
                End If
                MyPath = IO.Path.GetDirectoryName(MyPath)
                ' The template beside the assembly has the same file name as the per-user copy.
                MyPath += "\RegisteredMeasures.spm-cfg"
                If File.Exists(MyPath) = True Then
                    ' The template is copied first and the user copy is read, so later saves
                    ' change only the user's file and leave the template beside the assembly as it
                    ' was.
                    File.Copy(MyPath, mvarMeasuresFileName)
                    Dim MyErrorInfo As VirtualErrorInfoBase = Nothing
                    Dim XMLDocument As String = ReadFile(mvarMeasuresFileName, MyErrorInfo)
                    If (MyErrorInfo Is Nothing = False) OrElse (XMLDocument = "") Then Exit Sub
                    ReadMeasureXML(XMLDocument)
                Else
                    ' Neither file exists, so a minimal registry is written to the user folder and
                    ' loaded.
                    Me.CreateMeasureConfiguration()
                End If
            End If

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Parses the given XML into a new shared document, finds the RegisteredServers section under
    ''' Root, adds one if it is missing, and writes the document back to the file. A plain load
    ''' therefore always rewrites the file. If parsing fails, the new empty document is kept and the
    ''' servers node is not set.
    ''' </summary>
    Private Sub ReadMeasureXML(ByVal XMLData As String)
        Try
            mvarMeasuresDocument = New CubePlayerXmlDocument
            ' With no resolver, external resources such as a referenced DTD are not fetched while
            ' loading.
            mvarMeasuresDocument.XmlResolver = Nothing
            mvarMeasuresDocument.LoadXml(XMLData)

            ' GetElementsByTagName searches the whole tree in document order, so the first Root
            ' element found is used as the parent of the servers section.
            Dim MyNodes As Xml.XmlNodeList = mvarMeasuresDocument.GetElementsByTagName("Root")
            If MyNodes.Count <= 0 Then Exit Sub

            Dim MyNode As Xml.XmlNode = MyNodes.Item(0)
            If (MyNode.Name = "Root") = False Then Exit Sub
            If MyNode.ChildNodes Is Nothing = True Then Exit Sub
            If MyNode.ChildNodes.Count <= 0 Then Exit Sub

            Dim MyChild As XmlElement
            ' The loop has no Exit For, so when several RegisteredServers children exist, the last
            ' one becomes the servers node.
            For Each MyChild In MyNode.ChildNodes
                If MyChild.Name.Equals("RegisteredServers") Then mvarMeasuresServersNode = MyChild
            Next

            If mvarMeasuresServersNode Is Nothing Then
                ' Add the Registered Servers Section to the document
                ' with the appropriate child node
                mvarMeasuresServersNode = mvarMeasuresDocument.CreateElement("RegisteredServers")
                ' Appending to Root puts the new section after any other children. The save below
                ' writes it to disk, so the next load finds it.
                MyNode.AppendChild(mvarMeasuresServersNode)
            End If

            mvarMeasuresDocument.Save(mvarMeasuresFileName)
        Catch Ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Returns the file's text from EncodingUtility.ReadFile. If the read throws, it returns an
    ''' empty string and sets ErrorInfo to a fatal application error that names this class.
    ''' ErrorInfo is reset to Nothing first, so a caller can test it alone to learn whether this
    ''' call failed.
    ''' </summary>
    Private Function ReadFile(ByVal Filename As String, ByRef ErrorInfo As VirtualErrorInfoBase) As String

        ErrorInfo = Nothing

        Dim MyReader As StreamReader = Nothing
        Dim MyStream As FileStream = Nothing

        Dim ReturnValue As String = ""

        Try
            ReturnValue = EncodingUtility.ReadFile(Filename)

        Catch Ex As Exception
            ErrorInfo = New ApplicationError(ErrorTypeEnum.ApplicationError, ErrorSeverityEnum.FatalError, Ex, Me.GetType.FullName)
        Finally
            If (MyReader Is Nothing) = False Then MyReader.Close()
            If (MyStream Is Nothing) = False Then MyStream.Close()
        End Try

        Return ReturnValue

    End Function

    ''' <summary>
    ''' Exposes the shared document so callers can read it. Its changes reach the file only through
    ''' SaveMeasureDocument or another method that saves.
    ''' </summary>
    Public ReadOnly Property MeasuresDocument() As CubePlayerXmlDocument
        Get
            Return mvarMeasuresDocument
        End Get
    End Property

    Public ReadOnly Property MeasuresFileName() As String
        Get
            Return mvarMeasuresFileName
        End Get
    End Property

    ''' <summary>
    ''' Writes the whole shared document to the registry path and replaces the file. A failed write
    ''' or a Nothing document is discarded silently, so callers get no sign that a change exists
    ''' only in memory.
    ''' </summary>
    Public Sub SaveMeasureDocument()
        Try
            ' Save the Document
            mvarMeasuresDocument.Save(mvarMeasuresFileName)
        Catch ex As Exception

        End Try
    End Sub

#End Region

#Region "Registered Servers Collection"

    ''' <summary>
    ''' Fills the collection from the XML only when it is empty, adding a wrapper for each Server
    ''' child whose IsValidDocument is True. When the document never loaded, it returns an empty
    ''' collection rather than Nothing.
    ''' </summary>
    ReadOnly Property RegisteredServers() As RegisteredServers
        Get
            'Check to see if the Registered Servers Collection was instantiated.

            If mvarRegisteredServers Is Nothing Then mvarRegisteredServers = New RegisteredServers(Me)
            ' A non-empty collection is returned as it is. After ClearRegistry empties it, the
            ' next read builds new wrappers from the current XML.
            If mvarRegisteredServers.Count > 0 Then Return mvarRegisteredServers

            'Check to see if the Registered Servers node is set.
            If mvarMeasuresServersNode Is Nothing Then Return mvarRegisteredServers

            'Check to see if there are any Registered Servers to fill the Collection.
            If mvarMeasuresServersNode.ChildNodes Is Nothing Then Return mvarRegisteredServers
            If mvarMeasuresServersNode.ChildNodes.Count <= 0 Then Return mvarRegisteredServers

            Dim MyChildNode As XmlElement
            ' The loop variable is typed XmlElement, so each child is cast to an element. Only
            ' Server elements become wrappers, and each wrapper receives this client and its own
            ' node.
            For Each MyChildNode In mvarMeasuresServersNode.ChildNodes
                If MyChildNode.Name.Equals("Server") Then
                    Dim MyItem As New RegisteredServer(Me, MyChildNode)
                    ' A wrapper is built for every Server element, but only those that validate
                    ' are kept. Invalid nodes stay in the document and the file.
                    If MyItem.IsValidDocument = True Then mvarRegisteredServers.Add(MyItem)
                End If
            Next

            Return mvarRegisteredServers

        End Get
    End Property

    ''' <summary>
    ''' Get-or-create. A name not in the collection appends a Server node with a DisplayName CDATA
    ''' and an empty Databases container, saves the file, and returns the new wrapper. Reading this
    ''' property can therefore change the file. The collection is searched, filled from the XML first
    ''' when it is empty.
    ''' </summary>
    Default ReadOnly Property RegisteredServer(ByVal MyServerName As String) As RegisteredServer
        Get

            Try

                ' Attempt to find the servername in the collection
                Dim MyItem As RegisteredServer = Nothing
                Dim MyServers As RegisteredServers = Me.RegisteredServers
                If MyServers.Count > 0 Then MyItem = MyServers.Item(MyServerName)
                If (MyItem Is Nothing) = True Then

                    ' Without a loaded document or a servers section no node can be created, so
                    ' the caller gets Nothing rather than a new server.
                    If (mvarMeasuresDocument Is Nothing) = True Then Return Nothing
                    If (mvarMeasuresServersNode Is Nothing) = True Then Return Nothing

                    ' The new node is attached to the live servers section before its children are
                    ' added, so the save below writes the complete Server entry.
                    Dim MyServerNode As XmlElement = mvarMeasuresDocument.CreateElement("Server")
                    mvarMeasuresServersNode.AppendChild(MyServerNode)

                    Dim MyParentNode As XmlElement
                    Dim MyNode As XmlCDataSection
                    MyParentNode = mvarMeasuresDocument.CreateElement("DisplayName")
                    MyServerNode.AppendChild(MyParentNode)
                    MyNode = mvarMeasuresDocument.CreateCDataSection(MyServerName)
                    MyParentNode.AppendChild(MyNode)

                    MyParentNode = mvarMeasuresDocument.CreateElement("Databases")
                    MyServerNode.AppendChild(MyParentNode)

                    ' The node is saved before it is validated. If the new wrapper reports
                    ' IsValidDocument False, the saved node stays in the file, is not added to the
                    ' collection, and Nothing is returned.
                    SaveMeasureDocument()

                    Dim NewServer As New RegisteredServer(Me, MyServerNode)
                    If NewServer.IsValidDocument = True Then
                        mvarRegisteredServers.Add(NewServer)
                        Return NewServer
                    End If

                Else
                    Return MyItem
                End If

                Return Nothing

            Catch Ex As Exception

            End Try

            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Resolves the server through the get-or-create default property, so an unknown server is
    ''' created and saved first, and then finds or creates the database in that server's container.
    ''' A new database gets a DisplayName CDATA and an empty Cubes container and is saved before it
    ''' is wrapped. Example: asking for (S, D) on an empty registry writes the file twice, once for
    ''' S and once for D.
    ''' </summary>
    ReadOnly Property RegisteredDatabase(ByVal MyServerName As String, ByVal MyDatabaseName As String) As RegisteredDatabase
        Get
            Try
                Dim MyServer As RegisteredServer = Me.RegisteredServer(MyServerName)
                If (MyServer Is Nothing) = True Then Return Nothing

                ' Attempt to find the database in the collection
                Dim MyItem As RegisteredDatabase = MyServer.RegisteredDatabases.Item(MyDatabaseName)
                If (MyItem Is Nothing) = True Then

                    If (mvarMeasuresDocument Is Nothing) = True Then Return Nothing
                    ' ItemDatabases is the container that the new Database node is appended to.
                    ' When the server wrapper has none, Nothing is returned and no database node
                    ' is written.
                    If (MyServer.ItemDatabases Is Nothing) = True Then Return Nothing

                    Dim MyDatabaseNode As XmlElement = mvarMeasuresDocument.CreateElement("Database")
                    MyServer.ItemDatabases.AppendChild(MyDatabaseNode)

                    Dim MyParentNode As XmlElement
                    Dim MyNode As XmlCDataSection
                    MyParentNode = mvarMeasuresDocument.CreateElement("DisplayName")
                    MyDatabaseNode.AppendChild(MyParentNode)
                    MyNode = mvarMeasuresDocument.CreateCDataSection(MyDatabaseName)
                    MyParentNode.AppendChild(MyNode)

                    MyParentNode = mvarMeasuresDocument.CreateElement("Cubes")
                    MyDatabaseNode.AppendChild(MyParentNode)

                    SaveMeasureDocument()

                    Dim NewDatabase As New RegisteredDatabase(MyServer, MyDatabaseNode)
                    If NewDatabase.IsValidDocument = True Then
                        MyServer.RegisteredDatabases.Add(NewDatabase)
                        Return NewDatabase
                    End If

                Else
                    Return MyItem
                End If

                Return Nothing

            Catch Ex As Exception

            End Try

            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' The same get-or-create step one level down: it resolves or creates the server and database,
    ''' then finds or creates the cube. A new Cube node gets a DisplayName plus empty MeasureGroups
    ''' and Dimensions containers, which the measure-group and dimension methods fill later.
    ''' </summary>
    ReadOnly Property RegisteredCube(ByVal MyServerName As String, ByVal MyDatabaseName As String, ByVal MyCubeName As String) As RegisteredCube
        Get
            Try
                Dim MyDatabase As RegisteredDatabase = Me.RegisteredDatabase(MyServerName, MyDatabaseName)
                If (MyDatabase Is Nothing) = True Then Return Nothing

                ' Attempt to find the cube in the collection
                Dim MyItem As RegisteredCube = MyDatabase.RegisteredCubes.Item(MyCubeName)
                If (MyItem Is Nothing) = True Then

                    If (mvarMeasuresDocument Is Nothing) = True Then Return Nothing
                    ' ItemCubes is where the new Cube node goes. Without it the call returns
                    ' Nothing, after any missing server and database nodes have already been
                    ' created and saved.
                    If (MyDatabase.ItemCubes Is Nothing) = True Then Return Nothing

                    Dim MyCubeNode As XmlElement = mvarMeasuresDocument.CreateElement("Cube")
                    MyDatabase.ItemCubes.AppendChild(MyCubeNode)

                    Dim MyParentNode As XmlElement
                    Dim MyNode As XmlCDataSection
                    MyParentNode = mvarMeasuresDocument.CreateElement("DisplayName")
                    MyCubeNode.AppendChild(MyParentNode)
                    MyNode = mvarMeasuresDocument.CreateCDataSection(MyCubeName)
                    MyParentNode.AppendChild(MyNode)

                    MyParentNode = mvarMeasuresDocument.CreateElement("MeasureGroups")
                    MyCubeNode.AppendChild(MyParentNode)

                    MyParentNode = mvarMeasuresDocument.CreateElement("Dimensions")
                    MyCubeNode.AppendChild(MyParentNode)

                    SaveMeasureDocument()

                    Dim NewCube As New RegisteredCube(MyDatabase, MyCubeNode)
                    If NewCube.IsValidDocument = True Then
                        MyDatabase.RegisteredCubes.Add(NewCube)
                        Return NewCube
                    End If

                Else
                    Return MyItem
                End If

                Return Nothing

            Catch Ex As Exception

            End Try

            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Resolves or creates the whole path down to the cube, then finds or creates the dimension in
    ''' the cube's dimensions container. A new Dimension node holds a DisplayName and an empty
    ''' Hierarchies container.
    ''' </summary>
    ReadOnly Property RegisteredDimension(ByVal MyServerName As String, ByVal MyDatabaseName As String, ByVal MyCubeName As String, ByVal MyDimensionName As String) As RegisteredDimension
        Get
            Try
                Dim MyCube As RegisteredCube = Me.RegisteredCube(MyServerName, MyDatabaseName, MyCubeName)
                If (MyCube Is Nothing) = True Then Return Nothing

                ' Attempt to find the dimension in the collection
                Dim MyItem As RegisteredDimension = MyCube.RegisteredDimensions.Item(MyDimensionName)
                If (MyItem Is Nothing) = True Then

                    If (mvarMeasuresDocument Is Nothing) = True Then Return Nothing
                    If (MyCube.ItemDimensions Is Nothing) = True Then Return Nothing

                    Dim MyDimensionNode As XmlElement = mvarMeasuresDocument.CreateElement("Dimension")
                    MyCube.ItemDimensions.AppendChild(MyDimensionNode)

                    Dim MyParentNode As XmlElement
                    Dim MyNode As XmlCDataSection
                    MyParentNode = mvarMeasuresDocument.CreateElement("DisplayName")
                    MyDimensionNode.AppendChild(MyParentNode)
                    MyNode = mvarMeasuresDocument.CreateCDataSection(MyDimensionName)
                    MyParentNode.AppendChild(MyNode)

                    MyParentNode = mvarMeasuresDocument.CreateElement("Hierarchies")
                    MyDimensionNode.AppendChild(MyParentNode)

                    SaveMeasureDocument()

                    Dim NewDimension As New RegisteredDimension(MyCube, MyDimensionNode)
                    If NewDimension.IsValidDocument = True Then
                        MyCube.RegisteredDimensions.Add(NewDimension)
                        Return NewDimension
                    End If

                Else
                    Return MyItem
                End If

                Return Nothing

            Catch Ex As Exception

            End Try

            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' The deepest get-or-create lookup: each missing level on the path is created and saved in
    ''' turn. Example: on a registry that holds none of them, (S, D, C, Dim, H) creates a Server,
    ''' Database, Cube, Dimension and Hierarchy node and saves five times. A new Hierarchy gets
    ''' empty Members and Sets containers, which the calculated member and set methods use.
    ''' </summary>
    ReadOnly Property RegisteredHeirarchy(ByVal MyServerName As String, ByVal MyDatabaseName As String, ByVal MyCubeName As String, ByVal MyDimensionName As String, ByVal MyHeirarchyName As String) As RegisteredHeirarchy
        Get
            Try
                Dim MyDimension As RegisteredDimension = Me.RegisteredDimension(MyServerName, MyDatabaseName, MyCubeName, MyDimensionName)
                If (MyDimension Is Nothing) = True Then Return Nothing

                ' Attempt to find the hierarchy in the collection
                Dim MyItem As RegisteredHeirarchy = MyDimension.RegisteredHeirarchies.Item(MyHeirarchyName)
                If (MyItem Is Nothing) = True Then

                    If (mvarMeasuresDocument Is Nothing) = True Then Return Nothing
                    If (MyDimension.ItemHeirarchies Is Nothing) = True Then Return Nothing

                    Dim MyHeirarchyNode As XmlElement = mvarMeasuresDocument.CreateElement("Hierarchy")
                    MyDimension.ItemHeirarchies.AppendChild(MyHeirarchyNode)

                    Dim MyParentNode As XmlElement
                    Dim MyNode As XmlCDataSection
                    MyParentNode = mvarMeasuresDocument.CreateElement("DisplayName")
                    MyHeirarchyNode.AppendChild(MyParentNode)
                    MyNode = mvarMeasuresDocument.CreateCDataSection(MyHeirarchyName)
                    MyParentNode.AppendChild(MyNode)

                    MyParentNode = mvarMeasuresDocument.CreateElement("Members")
                    MyHeirarchyNode.AppendChild(MyParentNode)

                    MyParentNode = mvarMeasuresDocument.CreateElement("Sets")
                    MyHeirarchyNode.AppendChild(MyParentNode)

                    SaveMeasureDocument()

                    Dim NewHeirarchy As New RegisteredHeirarchy(MyDimension, MyHeirarchyNode)
                    If NewHeirarchy.IsValidDocument = True Then
                        MyDimension.RegisteredHeirarchies.Add(NewHeirarchy)
                        Return NewHeirarchy
                    End If

                Else
                    Return MyItem
                End If

                Return Nothing

            Catch Ex As Exception

            End Try

            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Adds a calculated member under the hierarchy of its parent member. The hierarchy is
    ''' addressed by the parent's server network name and its database, cube, dimension and
    ''' hierarchy names, and any missing level is created. Otherwise a Member node is written with
    ''' the member's name, the parent's unique name, the parent level's unique name and the
    ''' expression, then saved and added to the hierarchy's collection if valid.
    ''' </summary>
    Function RegisteredLocalCalculatedMember(ByRef MyLCM As LocalCalculatedMember) As Boolean
        Try
            Try
                ' Does A Calculated Member This Alias Already Exist?
                Dim MyHeirarchy As RegisteredHeirarchy = Me.RegisteredHeirarchy(MyLCM.ParentMember.Server.NetworkName, MyLCM.ParentMember.Database.Name, MyLCM.ParentMember.Cube.Name, MyLCM.ParentMember.Dimension.Name, MyLCM.ParentMember.Heirarchy.Name)
                If (MyHeirarchy Is Nothing) = True Then Return False
                ' The member's own name is the key within the hierarchy. A second member whose
                ' name is already present is treated as already registered, is not written, and
                ' returns True.
                Dim MyItem As RegisteredMember = MyHeirarchy.RegisteredMembers.Item(MyLCM.Name)
                If (MyItem Is Nothing) = True Then

                    If (mvarMeasuresDocument Is Nothing) = True Then Return False
                    If (MyHeirarchy.ItemMembers Is Nothing) = True Then Return False

                    Dim MyMemberNode As XmlElement = mvarMeasuresDocument.CreateElement("Member")
                    MyHeirarchy.ItemMembers.AppendChild(MyMemberNode)

                    Dim MyParentNode As XmlElement
                    Dim MyNode As XmlCDataSection
                    MyParentNode = mvarMeasuresDocument.CreateElement("DisplayName")
                    MyMemberNode.AppendChild(MyParentNode)
                    MyNode = mvarMeasuresDocument.CreateCDataSection(MyLCM.Name)
                    MyParentNode.AppendChild(MyNode)

                    MyParentNode = mvarMeasuresDocument.CreateElement("ParentMember")
                    MyMemberNode.AppendChild(MyParentNode)
                    MyNode = mvarMeasuresDocument.CreateCDataSection(MyLCM.ParentMember.UniqueName)
                    MyParentNode.AppendChild(MyNode)

                    MyParentNode = mvarMeasuresDocument.CreateElement("LevelUniqueName")
                    MyMemberNode.AppendChild(MyParentNode)
                    MyNode = mvarMeasuresDocument.CreateCDataSection(MyLCM.ParentMember.Level.UniqueName)
                    MyParentNode.AppendChild(MyNode)

                    MyParentNode = mvarMeasuresDocument.CreateElement("MdxCommand")
                    MyMemberNode.AppendChild(MyParentNode)
                    ' The MDX expression is stored as CDATA, so characters such as & and < in it
                    ' need no escaping.
                    MyNode = mvarMeasuresDocument.CreateCDataSection(MyLCM.Expression)
                    MyParentNode.AppendChild(MyNode)

                    SaveMeasureDocument()

                    Dim NewMember As New RegisteredMember(MyHeirarchy, MyMemberNode)
                    If NewMember.IsValidDocument = True Then
                        MyHeirarchy.RegisteredMembers.Add(NewMember)
                        Return True
                    End If

                Else
                    Return True
                End If

                Return False

            Catch Ex As Exception

            End Try
        Finally

        End Try

        Return False
    End Function

    ''' <summary>
    ''' Removes a registered calculated member. It finds the member by name under its parent's
    ''' hierarchy, detaches the node from the Members container, drops the wrapper from the
    ''' collection and saves. Resolving the hierarchy can still create missing path levels, even
    ''' when the call then returns False for an unknown member.
    ''' </summary>
    Function UnRegisteredLocalCalculatedMember(ByRef MyLCM As LocalCalculatedMember) As Boolean
        Try
            Dim MyHeirarchy As RegisteredHeirarchy = Me.RegisteredHeirarchy(MyLCM.ParentMember.Server.NetworkName, MyLCM.ParentMember.Database.Name, MyLCM.ParentMember.Cube.Name, MyLCM.ParentMember.Dimension.Name, MyLCM.ParentMember.Heirarchy.Name)
            If (MyHeirarchy Is Nothing) = True Then Return False
            Dim MyItem As RegisteredMember = MyHeirarchy.RegisteredMembers.Item(MyLCM.Name)
            If (MyItem Is Nothing) = True Then Return False
            If mvarMeasuresDocument Is Nothing Then Return False
            If MyHeirarchy.ItemMembers Is Nothing Then Return False
            If MyItem.ItemRoot Is Nothing Then Return False
            ' RemoveChild throws if the stored node is not a child of this container. The catch
            ' then returns False, and the node list is left unchanged.
            MyHeirarchy.ItemMembers.RemoveChild(MyItem.ItemRoot)
            MyHeirarchy.RegisteredMembers.Remove(MyItem)
            SaveMeasureDocument()
            Return True
        Catch ex As Exception

        End Try

        Return False
    End Function

    ''' <summary>
    ''' Rewrites a calculated member by removing its node and appending a new one, so the entry
    ''' moves to the end of the Members container. The entry is found from the existing member's
    ''' name and parent path, and the new node stays in that same hierarchy. MyNewParent supplies
    ''' only the ParentMember and LevelUniqueName values, and MyNewName becomes the new key.
    ''' </summary>
    Function EditLocalCalculatedMember(ByRef MyLCM As LocalCalculatedMember, ByVal MyNewParent As Member, _
         ByVal MyNewName As String, ByVal MyNewExpression As String) As Boolean
        Try

            Dim MyHeirarchy As RegisteredHeirarchy = Me.RegisteredHeirarchy(MyLCM.ParentMember.Server.NetworkName, MyLCM.ParentMember.Database.Name, MyLCM.ParentMember.Cube.Name, MyLCM.ParentMember.Dimension.Name, MyLCM.ParentMember.Heirarchy.Name)
            If (MyHeirarchy Is Nothing) = True Then Return False
            Dim MyItem As RegisteredMember = MyHeirarchy.RegisteredMembers.Item(MyLCM.Name)
            If (MyItem Is Nothing) = True Then Return False
            If mvarMeasuresDocument Is Nothing Then Return False
            If MyHeirarchy.ItemMembers Is Nothing Then Return False
            If MyItem.ItemRoot Is Nothing Then Return False
            MyHeirarchy.ItemMembers.RemoveChild(MyItem.ItemRoot)
            ' Both the node and the wrapper are gone from memory at this point. The file still
            ' holds the old entry until the save below runs.
            MyHeirarchy.RegisteredMembers.Remove(MyItem)
            Dim MyMemberNode As XmlElement = mvarMeasuresDocument.CreateElement("Member")
            MyHeirarchy.ItemMembers.AppendChild(MyMemberNode)

            ' DisplayName
            Dim MyParentNode As XmlElement = mvarMeasuresDocument.CreateElement("DisplayName")
            MyMemberNode.AppendChild(MyParentNode)
            Dim MyNode As XmlCDataSection = mvarMeasuresDocument.CreateCDataSection(MyNewName)
            MyParentNode.AppendChild(MyNode)

            ' ParentName
            MyParentNode = mvarMeasuresDocument.CreateElement("ParentMember")
            MyMemberNode.AppendChild(MyParentNode)
            MyNode = mvarMeasuresDocument.CreateCDataSection(MyNewParent.UniqueName)
            MyParentNode.AppendChild(MyNode)

            ' LevelName
            MyParentNode = mvarMeasuresDocument.CreateElement("LevelUniqueName")
            MyMemberNode.AppendChild(MyParentNode)
            MyNode = mvarMeasuresDocument.CreateCDataSection(MyNewParent.Level.UniqueName)
            MyParentNode.AppendChild(MyNode)

            ' Expression
            MyParentNode = mvarMeasuresDocument.CreateElement("MdxCommand")
            MyMemberNode.AppendChild(MyParentNode)
            MyNode = mvarMeasuresDocument.CreateCDataSection(MyNewExpression)
            MyParentNode.AppendChild(MyNode)

            MyItem = Nothing

            SaveMeasureDocument()

            Dim NewMember As New RegisteredMember(MyHeirarchy, MyMemberNode)
            If NewMember.IsValidDocument = True Then
                MyHeirarchy.RegisteredMembers.Add(NewMember)
                Return True
            End If

            ' This line is reached when the new wrapper is not valid: the new node is already
            ' saved but is not in the collection. A caught exception instead falls off the end of
            ' the function, which returns the Boolean default False.
            Return False

        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' Adds a calculated set under its own hierarchy, addressed by the hierarchy's server network
    ''' name and its database, cube, dimension and hierarchy names, and creates any missing level. A
    ''' set already registered under the same name returns True unchanged. Otherwise a Set node with
    ''' DisplayName and MdxCommand is written to the hierarchy's Sets container, saved and wrapped.
    ''' </summary>
    Function RegisteredLocalCalculatedSet(ByRef MyLCS As LocalCalculatedSet) As Boolean
        Try
            Try
                ' Does A Calculated Set With This Alias Already Exist?
                Dim MyHeirarchy As RegisteredHeirarchy = Me.RegisteredHeirarchy(MyLCS.Heirarchy.Server.NetworkName, MyLCS.Heirarchy.Database.Name, MyLCS.Heirarchy.Cube.Name, MyLCS.Heirarchy.Dimension.Name, MyLCS.Heirarchy.Name)
                If (MyHeirarchy Is Nothing) = True Then Return False
                Dim MyItem As RegisteredSet = MyHeirarchy.RegisteredSets.Item(MyLCS.Name)
                If (MyItem Is Nothing) = True Then

                    If mvarMeasuresDocument Is Nothing Then Return False
                    If MyHeirarchy.ItemSets Is Nothing Then Return False

                    Dim MySetNode As XmlElement = mvarMeasuresDocument.CreateElement("Set")
                    Dim MyParentNode As XmlElement
                    Dim MyNode As XmlCDataSection

                    MyHeirarchy.ItemSets.AppendChild(MySetNode)

                    ' DisplayName
                    MyParentNode = mvarMeasuresDocument.CreateElement("DisplayName")
                    MySetNode.AppendChild(MyParentNode)
                    MyNode = mvarMeasuresDocument.CreateCDataSection(MyLCS.Name)
                    MyParentNode.AppendChild(MyNode)

                    ' Expression
                    MyParentNode = mvarMeasuresDocument.CreateElement("MdxCommand")
                    MySetNode.AppendChild(MyParentNode)
                    MyNode = mvarMeasuresDocument.CreateCDataSection(MyLCS.Expression)
                    MyParentNode.AppendChild(MyNode)

                    SaveMeasureDocument()

                    Dim NewSet As New RegisteredSet(MyHeirarchy, MySetNode)
                    If NewSet.IsValidDocument = True Then
                        MyHeirarchy.RegisteredSets.Add(NewSet)
                        Return True
                    End If

                Else
                    Return True
                End If

                Return False

            Catch ex As Exception

            End Try
        Finally

        End Try
        Return False
    End Function

    ''' <summary>
    ''' Removes a calculated set's node from the hierarchy's Sets container and its wrapper from the
    ''' collection, then saves. Returning Nothing from a Boolean function gives False, so a caught
    ''' exception reports failure the same way as the guard clauses.
    ''' </summary>
    Function UnRegisteredLocalCalculatedSet(ByRef MyLCS As LocalCalculatedSet) As Boolean
        Try
            Dim MyHeirarchy As RegisteredHeirarchy = Me.RegisteredHeirarchy(MyLCS.Heirarchy.Server.NetworkName, MyLCS.Heirarchy.Database.Name, MyLCS.Heirarchy.Cube.Name, MyLCS.Heirarchy.Dimension.Name, MyLCS.Heirarchy.Name)
            If (MyHeirarchy Is Nothing) = True Then Return False
            Dim MyItem As RegisteredSet = MyHeirarchy.RegisteredSets.Item(MyLCS.Name)
            If (MyItem Is Nothing) = True Then Return False
            If mvarMeasuresDocument Is Nothing Then Return False
            If MyHeirarchy.ItemSets Is Nothing Then Return False
            If MyItem.ItemRoot Is Nothing Then Return False
            MyHeirarchy.ItemSets.RemoveChild(MyItem.ItemRoot)
            MyHeirarchy.RegisteredSets.Remove(MyItem)
            SaveMeasureDocument()
            Return True
        Catch ex As Exception

        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Rebuilds a calculated set in place of the old one. The old node and wrapper are removed, and
    ''' a Set node with the new name and expression is appended at the end of the same hierarchy's
    ''' Sets container, saved and wrapped. The old name locates the entry, so MyLCS.Name must still
    ''' hold it when this is called.
    ''' </summary>
    Function EditLocalCalculatedSet(ByRef MyLCS As LocalCalculatedSet, ByVal MyNewName As String, ByVal MyNewExpression As String) As Boolean
        Try

            Dim MyHeirarchy As RegisteredHeirarchy = Me.RegisteredHeirarchy(MyLCS.Heirarchy.Server.NetworkName, MyLCS.Heirarchy.Database.Name, MyLCS.Heirarchy.Cube.Name, MyLCS.Heirarchy.Dimension.Name, MyLCS.Heirarchy.Name)
            If (MyHeirarchy Is Nothing) = True Then Return False
            Dim MyItem As RegisteredSet = MyHeirarchy.RegisteredSets.Item(MyLCS.Name)
            If (MyItem Is Nothing) = True Then Return False
            If mvarMeasuresDocument Is Nothing Then Return False
            If MyHeirarchy.ItemSets Is Nothing Then Return False
            If MyItem.ItemRoot Is Nothing Then Return False
            MyHeirarchy.ItemSets.RemoveChild(MyItem.ItemRoot)
            MyHeirarchy.RegisteredSets.Remove(MyItem)

            Dim MyMemberNode As XmlElement = mvarMeasuresDocument.CreateElement("Set")
            MyHeirarchy.ItemSets.AppendChild(MyMemberNode)

            ' DisplayName
            Dim MyParentNode As XmlElement = mvarMeasuresDocument.CreateElement("DisplayName")
            MyMemberNode.AppendChild(MyParentNode)
            Dim MyNode As XmlCDataSection = mvarMeasuresDocument.CreateCDataSection(MyNewName)
            MyParentNode.AppendChild(MyNode)

            ' Expression
            MyParentNode = mvarMeasuresDocument.CreateElement("MdxCommand")
            MyMemberNode.AppendChild(MyParentNode)
            MyNode = mvarMeasuresDocument.CreateCDataSection(MyNewExpression)
            MyParentNode.AppendChild(MyNode)

            SaveMeasureDocument()

            MyItem = Nothing
            Dim NewSet As New RegisteredSet(MyHeirarchy, MyMemberNode)
            If NewSet.IsValidDocument = True Then
                MyHeirarchy.RegisteredSets.Add(NewSet)
                Return True
            End If

        Catch ex As Exception

        End Try
        Return False
    End Function

    ''' <summary>
    ''' Removes a measure registered under its measure group. The cube path is resolved and created
    ''' where missing, but the measure group must already be registered, because it is only looked
    ''' up here. The measure's node is detached from the group's measures container, the wrapper is
    ''' dropped and the file is saved.
    ''' </summary>
    Function UnRegisteredMeasure(ByRef MyMeasure As Measure) As Boolean
        Try

            Dim MyCube As RegisteredCube = Me.RegisteredCube(MyMeasure.Server.NetworkName, MyMeasure.Database.Name, MyMeasure.Cube.Name)
            If (MyCube Is Nothing) = True Then Return False
            Dim MyGroup As RegisteredMeasureGroup = MyCube.RegisteredMeasureGroups.Item(MyMeasure.MeasureGroup.Name)
            If (MyGroup Is Nothing) = True Then Return False
            Dim MyItem As RegisteredMeasure = MyGroup.RegisteredMeasures.Item(MyMeasure.Name)
            If (MyItem Is Nothing) = True Then Return False
            If mvarMeasuresDocument Is Nothing Then Return False

            If MyGroup.ItemMeasures Is Nothing Then Return False
            If MyItem.ItemRoot Is Nothing Then Return False

            MyGroup.ItemMeasures.RemoveChild(MyItem.ItemRoot)
            MyGroup.RegisteredMeasures.Remove(MyItem)

            SaveMeasureDocument()
            Return True

        Catch ex As Exception

        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Rebuilds a measure entry with a new name and MDX command and keeps the Scope of the current
    ''' measure object. FORMAT_STRING and SOLVE_ORDER are written only when they are non-empty, so
    ''' leaving out the optional arguments drops them from the rebuilt node. Example: EditMeasure(m,
    ''' "Margin", "[Measures].[A]-[Measures].[B]") yields a Measure node with only DisplayName,
    ''' Scope and MdxCommand.
    ''' </summary>
    Function EditMeasure(ByRef MyMeasure As Measure, ByVal MyMeasureName As String, ByVal MyMdxCommand As String, Optional ByVal MyFormatString As String = "", Optional ByVal MySolveOrder As String = "") As Boolean
        Try

            Dim MyCube As RegisteredCube = Me.RegisteredCube(MyMeasure.Server.NetworkName, MyMeasure.Database.Name, MyMeasure.Cube.Name)
            If (MyCube Is Nothing) = True Then Return False
            Dim MyGroup As RegisteredMeasureGroup = MyCube.RegisteredMeasureGroups.Item(MyMeasure.MeasureGroup.Name)
            If (MyGroup Is Nothing) = True Then Return False
            Dim MyItem As RegisteredMeasure = MyGroup.RegisteredMeasures.Item(MyMeasure.Name)
            If (MyItem Is Nothing) = True Then Return False
            If mvarMeasuresDocument Is Nothing Then Return False
            If MyGroup.ItemMeasures Is Nothing Then Return False
            If MyItem.ItemRoot Is Nothing Then Return False

            MyGroup.ItemMeasures.RemoveChild(MyItem.ItemRoot)
            MyGroup.RegisteredMeasures.Remove(MyItem)

            Dim MyMeasureNode As XmlElement = mvarMeasuresDocument.CreateElement("Measure")
            MyGroup.ItemMeasures.AppendChild(MyMeasureNode)

            ' DisplayName
            Dim MyParentNode As XmlElement = mvarMeasuresDocument.CreateElement("DisplayName")
            MyMeasureNode.AppendChild(MyParentNode)
            Dim MyNode As XmlCDataSection = mvarMeasuresDocument.CreateCDataSection(MyMeasureName)
            MyParentNode.AppendChild(MyNode)

            ' Scope
            MyParentNode = mvarMeasuresDocument.CreateElement("Scope")
            MyMeasureNode.AppendChild(MyParentNode)
            ' Scope is stored as the text of MeasureScope, the same form that RegisteredMeasure
            ' writes.
            MyNode = mvarMeasuresDocument.CreateCDataSection(MyMeasure.MeasureScope.ToString)
            MyParentNode.AppendChild(MyNode)

            ' Expression
            MyParentNode = mvarMeasuresDocument.CreateElement("MdxCommand")
            MyMeasureNode.AppendChild(MyParentNode)
            MyNode = mvarMeasuresDocument.CreateCDataSection(MyMdxCommand)
            MyParentNode.AppendChild(MyNode)

            ' FormatString
            If MyFormatString <> "" Then
                ' FORMAT_STRING and SOLVE_ORDER are spelt in upper case, as RegisteredMeasure
                ' writes them, so both methods produce nodes of the same shape.
                MyParentNode = mvarMeasuresDocument.CreateElement("FORMAT_STRING")
                MyMeasureNode.AppendChild(MyParentNode)
                MyNode = mvarMeasuresDocument.CreateCDataSection(MyFormatString)
                MyParentNode.AppendChild(MyNode)
            End If

            ' SolveOrder
            If MySolveOrder <> "" Then
                MyParentNode = mvarMeasuresDocument.CreateElement("SOLVE_ORDER")
                MyMeasureNode.AppendChild(MyParentNode)
                MyNode = mvarMeasuresDocument.CreateCDataSection(MySolveOrder)
                MyParentNode.AppendChild(MyNode)
            End If

            MyItem = Nothing
            SaveMeasureDocument()
            Dim NewMeasure As New RegisteredMeasure(MyGroup, MyMeasureNode)
            If NewMeasure.IsValidDocument = True Then
                MyGroup.RegisteredMeasures.Add(NewMeasure)
                Return True
            End If

            Return False

        Catch ex As Exception

        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Registers a measure under a measure group that must already exist in the cube, while the
    ''' cube path itself is found or created. If a measure with that name is already in the group,
    ''' it returns True unchanged. Otherwise every field of the measure object is written, and
    ''' unlike EditMeasure it writes FORMAT_STRING and SOLVE_ORDER even when they are empty.
    ''' </summary>
    Function RegisteredMeasure(ByRef MyMeasure As Measure) As Boolean
        Try
            Try
                ' Does this Measure already Exist?
                Dim MyCube As RegisteredCube = Me.RegisteredCube(MyMeasure.Server.NetworkName, MyMeasure.Database.Name, MyMeasure.Cube.Name)
                If (MyCube Is Nothing) = True Then Return False
                Dim MyGroup As RegisteredMeasureGroup = MyCube.RegisteredMeasureGroups.Item(MyMeasure.MeasureGroup.Name)
                If (MyGroup Is Nothing) = True Then Return False

                Dim MyItem As RegisteredMeasure = MyGroup.RegisteredMeasures.Item(MyMeasure.Name)
                If (MyItem Is Nothing) = True Then

                    If (mvarMeasuresDocument Is Nothing) = True Then Return False
                    If (MyGroup.ItemMeasures Is Nothing) = True Then Return False

                    Dim MyMeasureNode As XmlElement = mvarMeasuresDocument.CreateElement("Measure")
                    MyGroup.ItemMeasures.AppendChild(MyMeasureNode)

                    ' DisplayName
                    Dim MyParentNode As XmlElement = mvarMeasuresDocument.CreateElement("DisplayName")
                    MyMeasureNode.AppendChild(MyParentNode)
                    Dim MyNode As XmlCDataSection = mvarMeasuresDocument.CreateCDataSection(MyMeasure.Name)
                    MyParentNode.AppendChild(MyNode)

                    ' Scope
                    MyParentNode = mvarMeasuresDocument.CreateElement("Scope")
                    MyMeasureNode.AppendChild(MyParentNode)
                    MyNode = mvarMeasuresDocument.CreateCDataSection(MyMeasure.MeasureScope.ToString)
                    MyParentNode.AppendChild(MyNode)

                    ' Expression
                    MyParentNode = mvarMeasuresDocument.CreateElement("MdxCommand")
                    MyMeasureNode.AppendChild(MyParentNode)
                    MyNode = mvarMeasuresDocument.CreateCDataSection(MyMeasure.MemberExpression)
                    MyParentNode.AppendChild(MyNode)

                    ' FormatString
                    MyParentNode = mvarMeasuresDocument.CreateElement("FORMAT_STRING")
                    MyMeasureNode.AppendChild(MyParentNode)
                    MyNode = mvarMeasuresDocument.CreateCDataSection(MyMeasure.FormatString)
                    MyParentNode.AppendChild(MyNode)

                    ' SolveOrder
                    MyParentNode = mvarMeasuresDocument.CreateElement("SOLVE_ORDER")
                    MyMeasureNode.AppendChild(MyParentNode)
                    MyNode = mvarMeasuresDocument.CreateCDataSection(MyMeasure.SolveOrder)
                    MyParentNode.AppendChild(MyNode)

                    SaveMeasureDocument()
                    Dim NewMeasure As New RegisteredMeasure(MyGroup, MyMeasureNode)
                    If NewMeasure.IsValidDocument = True Then
                        MyGroup.RegisteredMeasures.Add(NewMeasure)
                        Return True
                    End If

                Else
                    Return True
                End If

                Return False

            Catch ex As Exception

            End Try
        Finally

        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Removes a measure group's whole node from the cube's measure groups container, together with
    ''' every measure under it, drops its wrapper and saves.
    ''' </summary>
    Function UnRegisteredMeasureGroup(ByRef MyMeasureGroup As CPMeasureGroup) As Boolean
        Try
            Try
                Dim MyCube As RegisteredCube = Me.RegisteredCube(MyMeasureGroup.Server.NetworkName, MyMeasureGroup.Database.Name, MyMeasureGroup.Cube.Name)
                If (MyCube Is Nothing) = True Then Return False
                Dim MyGroup As RegisteredMeasureGroup = MyCube.RegisteredMeasureGroups.Item(MyMeasureGroup.Name)
                If (MyGroup Is Nothing) = True Then Return False
                If mvarMeasuresDocument Is Nothing Then Return False

                If MyCube.ItemMeasureGroups Is Nothing Then Return False
                If MyGroup.ItemRoot Is Nothing Then Return False

                MyCube.ItemMeasureGroups.RemoveChild(MyGroup.ItemRoot)
                MyCube.RegisteredMeasureGroups.Remove(MyGroup)

                SaveMeasureDocument()
                Return True

            Catch ex As Exception

            End Try
        Finally

        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Finds or registers a measure group in its cube. A new MeasureGroup node gets a DisplayName
    ''' and an empty Measures container, which RegisteredMeasure later appends into. A group already
    ''' registered under the same name returns True unchanged.
    ''' </summary>
    Function RegisteredMeasureGroup(ByRef MyMeasureGroup As CPMeasureGroup) As Boolean
        Try
            ' Does this Measure Group already Exist?
            Dim MyCube As RegisteredCube = Me.RegisteredCube(MyMeasureGroup.Server.NetworkName, MyMeasureGroup.Database.Name, MyMeasureGroup.Cube.Name)
            If (MyCube Is Nothing) = True Then Return False
            Dim MyItem As RegisteredMeasureGroup = MyCube.RegisteredMeasureGroups.Item(MyMeasureGroup.Name)
            If (MyItem Is Nothing) = True Then

                If (mvarMeasuresDocument Is Nothing) = True Then Return False
                If (MyCube.ItemMeasureGroups Is Nothing) = True Then Return False

                Dim MyMeasureGroupNode As XmlElement = mvarMeasuresDocument.CreateElement("MeasureGroup")
                MyCube.ItemMeasureGroups.AppendChild(MyMeasureGroupNode)

                Dim MyParentNode As XmlElement
                Dim MyNode As XmlCDataSection
                MyParentNode = mvarMeasuresDocument.CreateElement("DisplayName")
                MyMeasureGroupNode.AppendChild(MyParentNode)
                MyNode = mvarMeasuresDocument.CreateCDataSection(MyMeasureGroup.Name)
                MyParentNode.AppendChild(MyNode)

                MyParentNode = mvarMeasuresDocument.CreateElement("Measures")
                MyMeasureGroupNode.AppendChild(MyParentNode)

                SaveMeasureDocument()
                Dim NewMeasureGroup As New RegisteredMeasureGroup(MyCube, MyMeasureGroupNode)
                If NewMeasureGroup.IsValidDocument = True Then
                    MyCube.RegisteredMeasureGroups.Add(NewMeasureGroup)
                    Return True
                End If

            Else
                Return True
            End If

            Return False

        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' Removes a named set group's node from the cube's named set groups container, together with
    ''' the named sets inside it, drops the wrapper and saves.
    ''' </summary>
    Function UnRegisteredNamedSetGroup(ByRef MyNamedSetGroup As NamedSetGroup) As Boolean
        Try
            Dim MyCube As RegisteredCube = Me.RegisteredCube(MyNamedSetGroup.Server.NetworkName, MyNamedSetGroup.Database.Name, MyNamedSetGroup.Cube.Name)
            If (MyCube Is Nothing) = True Then Return False
            Dim MyGroup As RegisteredNamedSetGroup = MyCube.RegisteredNamedSetGroups.Item(MyNamedSetGroup.Name)
            If (MyGroup Is Nothing) = True Then Return False
            If mvarMeasuresDocument Is Nothing Then Return False

            If MyCube.ItemNamedSetGroups Is Nothing Then Return False
            If MyGroup.ItemRoot Is Nothing Then Return False

            MyCube.ItemNamedSetGroups.RemoveChild(MyGroup.ItemRoot)
            MyCube.RegisteredNamedSetGroups.Remove(MyGroup)

            SaveMeasureDocument()
            Return True

        Catch ex As Exception

        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Finds or registers a named set group. A new NamedSetGroup node has a DisplayName and an
    ''' empty NamedSets container. The cube path is created when missing, and a group name already
    ''' registered returns True unchanged.
    ''' </summary>
    Function RegisteredNamedSetGroup(ByRef MyNamedSetGroup As NamedSetGroup) As Boolean
        Try
            ' Does this Named Set Group already Exist?
            Dim MyCube As RegisteredCube = Me.RegisteredCube(MyNamedSetGroup.Server.NetworkName, MyNamedSetGroup.Database.Name, MyNamedSetGroup.Cube.Name)
            If (MyCube Is Nothing) = True Then Return False
            Dim MyItem As RegisteredNamedSetGroup = MyCube.RegisteredNamedSetGroups.Item(MyNamedSetGroup.Name)
            If (MyItem Is Nothing) = True Then

                If (mvarMeasuresDocument Is Nothing) = True Then Return False
                If (MyCube.ItemNamedSetGroups Is Nothing) = True Then Return False

                Dim MyNamedSetGroupNode As XmlElement = mvarMeasuresDocument.CreateElement("NamedSetGroup")
                MyCube.ItemNamedSetGroups.AppendChild(MyNamedSetGroupNode)

                Dim MyParentNode As XmlElement
                Dim MyNode As XmlCDataSection
                MyParentNode = mvarMeasuresDocument.CreateElement("DisplayName")
                MyNamedSetGroupNode.AppendChild(MyParentNode)
                MyNode = mvarMeasuresDocument.CreateCDataSection(MyNamedSetGroup.Name)
                MyParentNode.AppendChild(MyNode)

                MyParentNode = mvarMeasuresDocument.CreateElement("NamedSets")
                MyNamedSetGroupNode.AppendChild(MyParentNode)

                SaveMeasureDocument()
                Dim NewNamedSetGroup As New RegisteredNamedSetGroup(MyCube, MyNamedSetGroupNode)
                If NewNamedSetGroup.IsValidDocument = True Then
                    MyCube.RegisteredNamedSetGroups.Add(NewNamedSetGroup)
                    Return True
                End If

            Else
                Return True
            End If

            Return False

        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' Rebuilds a named set inside its group. The entry is located by the group's name and the
    ''' set's current name. It is replaced by a NamedSet node with the new name, expression and
    ''' dimensions text, which is appended at the end of the group's NamedSets container, saved and
    ''' wrapped. The group itself is only looked up, never created.
    ''' </summary>
    Function EditNamedSet(ByRef MyNamedSet As NamedSet, ByVal MyNewName As String, ByVal MyNewExpresssion As String, ByVal MyNewDimensions As String) As Boolean
        Try

            Dim MyCube As RegisteredCube = Me.RegisteredCube(MyNamedSet.Server.NetworkName, MyNamedSet.Database.Name, MyNamedSet.Cube.Name)
            If (MyCube Is Nothing) = True Then Return False
            Dim MyGroup As RegisteredNamedSetGroup = MyCube.RegisteredNamedSetGroups.Item(MyNamedSet.NamedSetGroup.Name)
            If (MyGroup Is Nothing) = True Then Return False
            Dim MyItem As RegisteredNamedSet = MyGroup.RegisteredNamedSets.Item(MyNamedSet.Name)
            If (MyItem Is Nothing) = True Then Return False
            If mvarMeasuresDocument Is Nothing Then Return False
            If MyGroup.ItemNamedSets Is Nothing Then Return False
            If MyItem.ItemRoot Is Nothing Then Return False

            MyGroup.ItemNamedSets.RemoveChild(MyItem.ItemRoot)
            MyGroup.RegisteredNamedSets.Remove(MyItem)

            Dim MyNamedSetNode As XmlElement = mvarMeasuresDocument.CreateElement("NamedSet")
            MyGroup.ItemNamedSets.AppendChild(MyNamedSetNode)

            ' DisplayName
            Dim MyParentNode As XmlElement = mvarMeasuresDocument.CreateElement("DisplayName")
            MyNamedSetNode.AppendChild(MyParentNode)
            Dim MyNode As XmlCDataSection = mvarMeasuresDocument.CreateCDataSection(MyNewName)
            MyParentNode.AppendChild(MyNode)

            ' Expression
            MyParentNode = mvarMeasuresDocument.CreateElement("MdxCommand")
            MyNamedSetNode.AppendChild(MyParentNode)
            MyNode = mvarMeasuresDocument.CreateCDataSection(MyNewExpresssion)
            MyParentNode.AppendChild(MyNode)

            ' Dimensions
            MyParentNode = mvarMeasuresDocument.CreateElement("Dimensions")
            MyNamedSetNode.AppendChild(MyParentNode)
            MyNode = mvarMeasuresDocument.CreateCDataSection(MyNewDimensions)
            MyParentNode.AppendChild(MyNode)

            SaveMeasureDocument()
            Dim NewNamedSet As New RegisteredNamedSet(MyGroup, MyNamedSetNode)
            If NewNamedSet.IsValidDocument = True Then
                MyGroup.RegisteredNamedSets.Add(NewNamedSet)
                Return True
            End If

            Return False

        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' Removes a named set from its group and saves. Each missing level or item returns False
    ''' before anything is detached.
    ''' </summary>
    Function UnRegisteredNamedSet(ByRef MyNamedSet As NamedSet) As Boolean
        Try

            Dim MyCube As RegisteredCube = Me.RegisteredCube(MyNamedSet.Server.NetworkName, MyNamedSet.Database.Name, MyNamedSet.Cube.Name)
            If (MyCube Is Nothing) = True Then Return False
            Dim MyGroup As RegisteredNamedSetGroup = MyCube.RegisteredNamedSetGroups.Item(MyNamedSet.NamedSetGroup.Name)
            If (MyGroup Is Nothing) = True Then Return False
            Dim MyItem As RegisteredNamedSet = MyGroup.RegisteredNamedSets.Item(MyNamedSet.Name)
            If (MyItem Is Nothing) = True Then Return False
            If mvarMeasuresDocument Is Nothing Then Return False

            If MyGroup.ItemNamedSets Is Nothing Then Return False
            If MyItem.ItemRoot Is Nothing Then Return False

            MyGroup.ItemNamedSets.RemoveChild(MyItem.ItemRoot)
            MyGroup.RegisteredNamedSets.Remove(MyItem)

            SaveMeasureDocument()
            Return True

        Catch ex As Exception

        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Registers a named set in a named set group that must already exist, writing its name, set
    ''' expression and set dimensions as CDATA children. A name already registered returns True
    ''' unchanged.
    ''' </summary>
    Function RegisteredNamedSet(ByRef MyNamedSet As NamedSet) As Boolean
        Try
            Try
                ' Does this Named Set already Exist?
                Dim MyCube As RegisteredCube = Me.RegisteredCube(MyNamedSet.Server.NetworkName, MyNamedSet.Database.Name, MyNamedSet.Cube.Name)
                If (MyCube Is Nothing) = True Then Return False
                Dim MyGroup As RegisteredNamedSetGroup = MyCube.RegisteredNamedSetGroups.Item(MyNamedSet.NamedSetGroup.Name)
                If (MyGroup Is Nothing) = True Then Return False
                Dim MyItem As RegisteredNamedSet = MyGroup.RegisteredNamedSets.Item(MyNamedSet.Name)
                If (MyItem Is Nothing) = True Then

                    If (mvarMeasuresDocument Is Nothing) = True Then Return False
                    If (MyGroup.ItemNamedSets Is Nothing) = True Then Return False

                    Dim MyNamedSetNode As XmlElement = mvarMeasuresDocument.CreateElement("NamedSet")
                    MyGroup.ItemNamedSets.AppendChild(MyNamedSetNode)

                    ' DisplayName
                    Dim MyParentNode As XmlElement = mvarMeasuresDocument.CreateElement("DisplayName")
                    MyNamedSetNode.AppendChild(MyParentNode)
                    Dim MyNode As XmlCDataSection = mvarMeasuresDocument.CreateCDataSection(MyNamedSet.Name)
                    MyParentNode.AppendChild(MyNode)

                    ' Expression
                    MyParentNode = mvarMeasuresDocument.CreateElement("MdxCommand")
                    MyNamedSetNode.AppendChild(MyParentNode)
                    MyNode = mvarMeasuresDocument.CreateCDataSection(MyNamedSet.SetExpression)
                    MyParentNode.AppendChild(MyNode)

                    ' Dimensions
                    MyParentNode = mvarMeasuresDocument.CreateElement("Dimensions")
                    MyNamedSetNode.AppendChild(MyParentNode)
                    MyNode = mvarMeasuresDocument.CreateCDataSection(MyNamedSet.SetDimensions)
                    MyParentNode.AppendChild(MyNode)

                    SaveMeasureDocument()
                    Dim NewNamedSet As New RegisteredNamedSet(MyGroup, MyNamedSetNode)
                    If NewNamedSet.IsValidDocument = True Then
                        MyGroup.RegisteredNamedSets.Add(NewNamedSet)
                        Return True
                    End If

                Else
                    Return True
                End If

                Return False

            Catch ex As Exception

            End Try
        Finally

        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Finds or registers an inner query group. New InnerQueryGroup nodes are appended to the
    ''' cube's ItemNamedSetGroups container, the same parent element that holds NamedSetGroup nodes,
    ''' and each gets a DisplayName and an empty InnerQueries container. Lookups use the separate
    ''' RegisteredInnerQueryGroups collection, so the two kinds share a parent in the XML but not a
    ''' collection.
    ''' </summary>
    Function RegisteredInnerQueryGroup(ByRef MyNamedSetGroup As CPInnerQueryGroup) As Boolean
        Try
            ' Does this Inner Query Group already Exist?
            Dim MyCube As RegisteredCube = Me.RegisteredCube(MyNamedSetGroup.Server.NetworkName, MyNamedSetGroup.Database.Name, MyNamedSetGroup.Cube.Name)
            If (MyCube Is Nothing) = True Then Return False
            Dim MyItem As RegisteredInnerQueryGroup = MyCube.RegisteredInnerQueryGroups.Item(MyNamedSetGroup.Name)
            If (MyItem Is Nothing) = True Then

                If (mvarMeasuresDocument Is Nothing) = True Then Return False
                If (MyCube.ItemNamedSetGroups Is Nothing) = True Then Return False

                Dim MyNamedSetGroupNode As XmlElement = mvarMeasuresDocument.CreateElement("InnerQueryGroup")
                MyCube.ItemNamedSetGroups.AppendChild(MyNamedSetGroupNode)

                Dim MyParentNode As XmlElement
                Dim MyNode As XmlCDataSection
                MyParentNode = mvarMeasuresDocument.CreateElement("DisplayName")
                MyNamedSetGroupNode.AppendChild(MyParentNode)
                MyNode = mvarMeasuresDocument.CreateCDataSection(MyNamedSetGroup.Name)
                MyParentNode.AppendChild(MyNode)

                MyParentNode = mvarMeasuresDocument.CreateElement("InnerQueries")
                MyNamedSetGroupNode.AppendChild(MyParentNode)

                SaveMeasureDocument()
                Dim NewInnerQueryGroup As New RegisteredInnerQueryGroup(MyCube, MyNamedSetGroupNode)
                If NewInnerQueryGroup.IsValidDocument = True Then
                    MyCube.RegisteredInnerQueryGroups.Add(NewInnerQueryGroup)
                    Return True
                End If

            Else
                Return True
            End If

            Return False

        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' Removes an inner query group's node from the shared named set groups container, where
    ''' RegisteredInnerQueryGroup put it, and drops the group from the inner query group collection.
    ''' </summary>
    Function UnRegisteredInnerQueryGroup(ByRef MyNamedSetGroup As CPInnerQueryGroup) As Boolean
        Try
            Dim MyCube As RegisteredCube = Me.RegisteredCube(MyNamedSetGroup.Server.NetworkName, MyNamedSetGroup.Database.Name, MyNamedSetGroup.Cube.Name)
            If (MyCube Is Nothing) = True Then Return False
            Dim MyGroup As RegisteredInnerQueryGroup = MyCube.RegisteredInnerQueryGroups.Item(MyNamedSetGroup.Name)
            If (MyGroup Is Nothing) = True Then Return False
            If mvarMeasuresDocument Is Nothing Then Return False

            If MyCube.ItemNamedSetGroups Is Nothing Then Return False
            If MyGroup.ItemRoot Is Nothing Then Return False

            MyCube.ItemNamedSetGroups.RemoveChild(MyGroup.ItemRoot)
            MyCube.RegisteredInnerQueryGroups.Remove(MyGroup)

            SaveMeasureDocument()
            Return True

        Catch ex As Exception

        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Registers an inner query in an inner query group that must already exist. It writes an
    ''' InnerQuery node with DisplayName and MdxCommand into the group's ItemNamedSets container. A
    ''' name already registered returns True unchanged.
    ''' </summary>
    Function RegisteredInnerQuery(ByRef MyNamedSet As CPInnerQuery) As Boolean
        Try
            Try
                ' Does this Inner Query already Exist?
                Dim MyCube As RegisteredCube = Me.RegisteredCube(MyNamedSet.Server.NetworkName, MyNamedSet.Database.Name, MyNamedSet.Cube.Name)
                If (MyCube Is Nothing) = True Then Return False
                Dim MyGroup As RegisteredInnerQueryGroup = MyCube.RegisteredInnerQueryGroups.Item(MyNamedSet.CPInnerQueryGroup.Name)
                If (MyGroup Is Nothing) = True Then Return False
                Dim MyItem As RegisteredInnerQuery = MyGroup.RegisteredInnerQueries.Item(MyNamedSet.Name)
                If (MyItem Is Nothing) = True Then

                    If (mvarMeasuresDocument Is Nothing) = True Then Return False
                    If (MyGroup.ItemNamedSets Is Nothing) = True Then Return False

                    Dim MyNamedSetNode As XmlElement = mvarMeasuresDocument.CreateElement("InnerQuery")
                    MyGroup.ItemNamedSets.AppendChild(MyNamedSetNode)

                    ' DisplayName
                    Dim MyParentNode As XmlElement = mvarMeasuresDocument.CreateElement("DisplayName")
                    MyNamedSetNode.AppendChild(MyParentNode)
                    Dim MyNode As XmlCDataSection = mvarMeasuresDocument.CreateCDataSection(MyNamedSet.Name)
                    MyParentNode.AppendChild(MyNode)

                    ' Expression
                    MyParentNode = mvarMeasuresDocument.CreateElement("MdxCommand")
                    MyNamedSetNode.AppendChild(MyParentNode)
                    MyNode = mvarMeasuresDocument.CreateCDataSection(MyNamedSet.MdxCommand)
                    MyParentNode.AppendChild(MyNode)

                    SaveMeasureDocument()
                    Dim NewInnerQuery As New RegisteredInnerQuery(MyGroup, MyNamedSetNode)
                    If NewInnerQuery.IsValidDocument = True Then
                        MyGroup.RegisteredInnerQueries.Add(NewInnerQuery)
                        Return True
                    End If

                Else
                    Return True
                End If

                Return False

            Catch ex As Exception

            End Try
        Finally

        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Removes an inner query's node from its group's ItemNamedSets container, the same container
    ''' that RegisteredInnerQuery appends to, and drops the wrapper.
    ''' </summary>
    Function UnRegisteredInnerQuery(ByRef MyNamedSet As CPInnerQuery) As Boolean
        Try
            Dim MyCube As RegisteredCube = Me.RegisteredCube(MyNamedSet.Server.NetworkName, MyNamedSet.Database.Name, MyNamedSet.Cube.Name)
            If (MyCube Is Nothing) = True Then Return False
            Dim MyGroup As RegisteredInnerQueryGroup = MyCube.RegisteredInnerQueryGroups.Item(MyNamedSet.CPInnerQueryGroup.Name)
            If (MyGroup Is Nothing) = True Then Return False
            Dim MyItem As RegisteredInnerQuery = MyGroup.RegisteredInnerQueries.Item(MyNamedSet.Name)
            If (MyItem Is Nothing) = True Then Return False
            If mvarMeasuresDocument Is Nothing Then Return False

            If MyGroup.ItemNamedSets Is Nothing Then Return False
            If MyItem.ItemRoot Is Nothing Then Return False

            MyGroup.ItemNamedSets.RemoveChild(MyItem.ItemRoot)
            MyGroup.RegisteredInnerQueries.Remove(MyItem)

            SaveMeasureDocument()
            Return True

        Catch ex As Exception

        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Replaces an inner query with a rebuilt node that carries a new name and MDX command. The
    ''' entry is found by the query's current name, and the new node goes to the end of the group's
    ''' container.
    ''' </summary>
    Function EditInnerQuery(ByRef MyNamedSet As CPInnerQuery, ByVal MyNewName As String, ByVal MyNewExpresssion As String) As Boolean
        Try

            Dim MyCube As RegisteredCube = Me.RegisteredCube(MyNamedSet.Server.NetworkName, MyNamedSet.Database.Name, MyNamedSet.Cube.Name)
            If (MyCube Is Nothing) = True Then Return False
            Dim MyGroup As RegisteredInnerQueryGroup = MyCube.RegisteredInnerQueryGroups.Item(MyNamedSet.CPInnerQueryGroup.Name)
            If (MyGroup Is Nothing) = True Then Return False
            Dim MyItem As RegisteredInnerQuery = MyGroup.RegisteredInnerQueries.Item(MyNamedSet.Name)
            If (MyItem Is Nothing) = True Then Return False
            If mvarMeasuresDocument Is Nothing Then Return False
            If MyGroup.ItemNamedSets Is Nothing Then Return False
            If MyItem.ItemRoot Is Nothing Then Return False

            MyGroup.ItemNamedSets.RemoveChild(MyItem.ItemRoot)
            MyGroup.RegisteredInnerQueries.Remove(MyItem)

            Dim MyNamedSetNode As XmlElement = mvarMeasuresDocument.CreateElement("InnerQuery")
            MyGroup.ItemNamedSets.AppendChild(MyNamedSetNode)

            ' DisplayName
            Dim MyParentNode As XmlElement = mvarMeasuresDocument.CreateElement("DisplayName")
            MyNamedSetNode.AppendChild(MyParentNode)
            Dim MyNode As XmlCDataSection = mvarMeasuresDocument.CreateCDataSection(MyNewName)
            MyParentNode.AppendChild(MyNode)

            ' Expression
            MyParentNode = mvarMeasuresDocument.CreateElement("MdxCommand")
            MyNamedSetNode.AppendChild(MyParentNode)
            MyNode = mvarMeasuresDocument.CreateCDataSection(MyNewExpresssion)
            MyParentNode.AppendChild(MyNode)

            SaveMeasureDocument()
            Dim NewInnerQuery As New RegisteredInnerQuery(MyGroup, MyNamedSetNode)
            If NewInnerQuery.IsValidDocument = True Then
                MyGroup.RegisteredInnerQueries.Add(NewInnerQuery)
                Return True
            End If

            Return False

        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' Works like EditInnerQuery, but the rebuilt node takes its name and MdxCommand from the query
    ''' object itself, so it stores whatever the object now holds. The lookup uses MyNamedSet.Name,
    ''' so it finds the entry only if the name has not changed since registration.
    ''' </summary>
    Function ReplaceInnerQuery(ByRef MyNamedSet As CPInnerQuery) As Boolean
        Try
            Dim MyCube As RegisteredCube = Me.RegisteredCube(MyNamedSet.Server.NetworkName, MyNamedSet.Database.Name, MyNamedSet.Cube.Name)
            If (MyCube Is Nothing) = True Then Return False
            Dim MyGroup As RegisteredInnerQueryGroup = MyCube.RegisteredInnerQueryGroups.Item(MyNamedSet.CPInnerQueryGroup.Name)
            If (MyGroup Is Nothing) = True Then Return False
            Dim MyItem As RegisteredInnerQuery = MyGroup.RegisteredInnerQueries.Item(MyNamedSet.Name)
            If (MyItem Is Nothing) = True Then Return False
            If mvarMeasuresDocument Is Nothing Then Return False
            If MyGroup.ItemNamedSets Is Nothing Then Return False
            If MyItem.ItemRoot Is Nothing Then Return False

            MyGroup.ItemNamedSets.RemoveChild(MyItem.ItemRoot)
            MyGroup.RegisteredInnerQueries.Remove(MyItem)

            Dim MyNamedSetNode As XmlElement = mvarMeasuresDocument.CreateElement("InnerQuery")
            MyGroup.ItemNamedSets.AppendChild(MyNamedSetNode)

            ' DisplayName
            Dim MyParentNode As XmlElement = mvarMeasuresDocument.CreateElement("DisplayName")
            MyNamedSetNode.AppendChild(MyParentNode)
            Dim MyNode As XmlCDataSection = mvarMeasuresDocument.CreateCDataSection(MyNamedSet.Name)
            MyParentNode.AppendChild(MyNode)

            ' Expression
            MyParentNode = mvarMeasuresDocument.CreateElement("MdxCommand")
            MyNamedSetNode.AppendChild(MyParentNode)
            MyNode = mvarMeasuresDocument.CreateCDataSection(MyNamedSet.MdxCommand)
            MyParentNode.AppendChild(MyNode)

            SaveMeasureDocument()
            ' MyItem is reused for the new wrapper, and the collection no longer holds the removed
            ' one.
            MyItem = New RegisteredInnerQuery(MyGroup, MyNamedSetNode)
            If MyItem.IsValidDocument = True Then
                MyGroup.RegisteredInnerQueries.Add(MyItem)
                Return True
            End If

            Return False

        Catch ex As Exception

        End Try
    End Function

#End Region

#Region "Change Connection 'Find and Replace'"

    ''' <summary>
    ''' Renames servers, databases and cubes in the XML in place, matching their DisplayName without
    ''' regard to case. Each level is matched on its own: a database named MyFindDatabase is renamed
    ''' under every server, not only under a matched server. An empty find string, or a replace
    ''' string of *, leaves that level unchanged. The file is saved and True returned only when at
    ''' least one name changed, and the wrappers in memory are not rebuilt.
    ''' </summary>
    Function ChangeConnection(Optional ByVal MyFindServer As String = "", _
        Optional ByVal MyFindDatabase As String = "", Optional ByVal MyFindCube As String = "", _
        Optional ByVal MyReplaceServer As String = "", Optional ByVal MyReplaceDatabase As String = "", _
        Optional ByVal MyReplaceCube As String = "") As Boolean

        Try

            Dim Modified As Boolean
            Dim ServerName As String = String.Empty
            Dim DatabaseName As String = String.Empty
            Dim CubeName As String = String.Empty

            ' Locate "Root" Node
            Dim MyNodes As Xml.XmlNodeList = MeasuresDocument.GetElementsByTagName("Root")
            If MyNodes.Count <= 0 Then GoTo LeaveNow

            Dim MyNode As XmlNode = MyNodes.Item(0)
            If (MyNode.Name = "Root") = False Then Return False
            If MyNode.ChildNodes Is Nothing = True Then Return False
            If MyNode.ChildNodes.Count <= 0 Then Return False

            Dim MyChild As XmlElement
            Dim MyRegisteredServersNode As XmlElement = Nothing
            ' This loop uses the first RegisteredServers child and stops with Exit For, whereas
            ' ReadMeasureXML keeps the last one when several exist.
            For Each MyChild In MyNode.ChildNodes
                If MyChild.Name.Equals("RegisteredServers") Then
                    MyRegisteredServersNode = MyChild
                    Exit For
                End If
            Next
            If MyRegisteredServersNode Is Nothing Then Return False
            If MyRegisteredServersNode.ChildNodes Is Nothing = True Then Return False
            If MyRegisteredServersNode.ChildNodes.Count <= 0 Then Return False

            Dim MyServersNode As XmlElement
            Dim I1 As Integer
            For Each MyServersNode In MyRegisteredServersNode.ChildNodes

                ' Only Server elements that have children are visited, and their DisplayName and
                ' Databases children are handled in whatever order they appear.
                If (MyServersNode.Name.Equals("Server")) AndAlso (MyServersNode.ChildNodes.Count > 0) Then

                    For I1 = 0 To MyServersNode.ChildNodes.Count - 1

                        If MyServersNode.ChildNodes(I1).Name = "DisplayName" Then
                            If (MyServersNode.ChildNodes(I1).ChildNodes Is Nothing = False) AndAlso (MyServersNode.ChildNodes(I1).ChildNodes.Count > 0) Then
                                ' The name is read from the first child of DisplayName, cast to a
                                ' CDATA section, which is the form every DisplayName written in
                                ' this class takes. A plain text node there would fail the cast
                                ' and end the call through the catch.
                                ServerName = CType(MyServersNode.ChildNodes(I1).ChildNodes(0), XmlCDataSection).Value
                                If MyReplaceServer.Equals("*") = False Then
                                    ' Example: find "OLAP1" with replace "Olap2" turns a
                                    ' DisplayName of olap1 into Olap2, because both sides are
                                    ' upper-cased before the comparison. The stored value takes
                                    ' the replace string exactly as given.
                                    If (MyFindServer <> "") AndAlso (MyFindServer.ToUpper.Equals(ServerName.ToUpper) = True) Then
                                        ' We have a match so change it
                                        CType(MyServersNode.ChildNodes(I1).ChildNodes(0), XmlCDataSection).Value = MyReplaceServer
                                        Modified = True
                                    End If
                                End If

                            End If
                        End If

                        ' Databases are searched only inside the Databases child of each Server,
                        ' by index over its children.
                        If MyServersNode.ChildNodes(I1).Name = "Databases" Then
                            If (MyServersNode.ChildNodes(I1).ChildNodes Is Nothing = False) Then
                                If MyServersNode.ChildNodes(I1).ChildNodes.Count > 0 Then
                                    Dim MyDatabaseNode As XmlNode
                                    Dim I2 As Integer
                                    For I2 = 0 To MyServersNode.ChildNodes(I1).ChildNodes.Count - 1
                                        MyDatabaseNode = MyServersNode.ChildNodes(I1).ChildNodes(I2)

                                        ' Database entries are picked out by element name, and
                                        ' other children of Databases are skipped.
                                        If MyDatabaseNode.Name.Equals("Database") Then

                                            If (MyDatabaseNode.ChildNodes Is Nothing = False) Then
                                                If MyDatabaseNode.ChildNodes.Count > 0 Then

                                                    Dim MyDatabaseChildNode As XmlNode
                                                    For I3 = 0 To MyDatabaseNode.ChildNodes.Count - 1
                                                        MyDatabaseChildNode = MyDatabaseNode.ChildNodes(I3)

                                                        If MyDatabaseChildNode.Name = "DisplayName" Then
                                                            If (MyDatabaseChildNode.ChildNodes Is Nothing = False) AndAlso (MyDatabaseChildNode.ChildNodes.Count > 0) Then
                                                                DatabaseName = CType(MyDatabaseChildNode.ChildNodes(0), XmlCDataSection).Value
                                                                ' Database renaming does not depend on the server
                                                                ' match above, so it applies wherever the database
                                                                ' name occurs.
                                                                If MyReplaceDatabase.Equals("*") = False Then
                                                                    If (MyFindDatabase <> "") AndAlso (MyFindDatabase.ToUpper.Equals(DatabaseName.ToUpper) = True) Then
                                                                        ' We have a match so change it
                                                                        CType(MyDatabaseChildNode.ChildNodes(0), XmlCDataSection).Value = MyReplaceDatabase
                                                                        Modified = True
                                                                    End If
                                                                End If
                                                            End If
                                                        End If

                                                        If MyDatabaseChildNode.Name = "Cubes" Then
                                                            Dim CubesNode As XmlNode = MyDatabaseChildNode

                                                            If (CubesNode.ChildNodes Is Nothing = False) AndAlso (CubesNode.ChildNodes.Count > 0) Then
                                                                Dim MyCubeNode As XmlNode
                                                                ' Every child of Cubes is treated as a cube, without
                                                                ' a check of its element name, and its DisplayName
                                                                ' is matched the same way.
                                                                For Each MyCubeNode In CubesNode.ChildNodes
                                                                    If (MyCubeNode.ChildNodes Is Nothing = False) AndAlso (MyCubeNode.ChildNodes.Count > 0) Then
                                                                        Dim I4 As Integer
                                                                        For I4 = 0 To MyCubeNode.ChildNodes.Count - 1
                                                                            If MyCubeNode.ChildNodes(I4).Name = "DisplayName" Then
                                                                                If (MyCubeNode.ChildNodes(I4).ChildNodes Is Nothing = False) AndAlso (MyCubeNode.ChildNodes(I4).ChildNodes.Count > 0) Then
                                                                                    ' CubeName, like ServerName and DatabaseName, holds
                                                                                    ' only the last value read and is used just for the
                                                                                    ' comparison.
                                                                                    CubeName = CType(MyCubeNode.ChildNodes(I4).ChildNodes(0), XmlCDataSection).Value
                                                                                    If MyReplaceCube.Equals("*") = False Then
                                                                                        If (MyFindCube <> "") AndAlso (MyFindCube.ToUpper.Equals(CubeName.ToUpper) = True) Then
                                                                                            ' We have a match so change it
                                                                                            CType(MyCubeNode.ChildNodes(I4).ChildNodes(0), XmlCDataSection).Value = MyReplaceCube
                                                                                            Modified = True
                                                                                        End If
                                                                                    End If
                                                                                End If
                                                                            End If
                                                                        Next
                                                                    End If
                                                                Next
                                                            End If
                                                        End If

                                                    Next

                                                End If
                                            End If
                                        End If
                                    Next

                                End If
                            End If
                        End If
                    Next
                End If

            Next

            ' The save goes straight to the document's Save rather than SaveMeasureDocument, so a
            ' write failure lands in this method's catch and returns False.
            If Modified = True Then
                MeasuresDocument.Save(MeasuresFileName)
                Return True
            End If

        Catch ex As Exception

        End Try

LeaveNow:

        Return False

    End Function

#End Region

#Region "Clear Collections"
    ''' <summary>
    ''' Empties the server collection without touching the XML or the file. The next
    ''' RegisteredServers read refills it with new wrappers from the current document. The
    ''' collection is created first, so Clear always has an object to act on.
    ''' </summary>
    Public Sub ClearRegistry()
        If mvarRegisteredServers Is Nothing Then mvarRegisteredServers = New RegisteredServers(Me)
        Try
            mvarRegisteredServers.Clear()
        Catch ex As Exception

        End Try
    End Sub
#End Region

End Class
