' Wraps an XML description of registered databases, cubes and dimensions in linked object trees.
' Each Registered* item takes its own XML element, reads the CDATA text of its DisplayName child
' and remembers its container child elements. It marks itself valid only when a non-empty name was
' found. Parents fill their child collections lazily from those remembered containers when a
' collection property is read while empty, keeping only the valid children. The collection classes
' append items unless one with the same exact name is present, look items up by index or
' case-insensitive name, and reach RegisteredServer and Client through the parent chain. A cube
' also adds any missing Dimensions, NamedSetGroups or InnerQueryGroups container to its XML and
' asks the client to save the measures document.
Imports Microsoft.AnalysisServices.AdomdClient
Imports Microsoft.AnalysisServices
Imports System.Windows.Forms
Imports GarroTix.Utility
Imports System.Xml
Imports GarroTixAdomdServer.Constants


''' <summary>
''' Wraps one Cube element. The constructor parses it at once, while the four child collections are
''' filled from the remembered container elements only when their properties are first read.
''' </summary>
Friend Class RegisteredCube
    Inherits Object

    ''' <summary>
    ''' Display name read from the DisplayName CDATA section; it stays empty when parsing stops
    ''' early.
    ''' </summary>
    Private mvarName As String

    ''' <summary>
    ''' Parent database; RegisteredServer and Client are resolved through it on every call rather
    ''' than being stored here.
    ''' </summary>
    Private mvarRegisteredDatabase As RegisteredDatabase
    Private mvarRegisteredMeasureGroups As RegisteredMeasureGroups
    Private mvarRegisteredDimensions As RegisteredDimensions
    Private mvarRegisteredNamedSetGroups As RegisteredNamedSetGroups
    Private mvarRegisteredInnerQueryGroups As RegisteredInnerQueryGroups

    ''' <summary>
    ''' The Cube element passed in. Any missing containers created during parsing are appended to
    ''' it.
    ''' </summary>
    Private mvarItemRoot As XmlElement
    Private mvarItemMeasureGroups As XmlElement
    Private mvarItemDimensions As XmlElement
    Private mvarItemNamedSetGroups As XmlElement
    Private mvarItemInnerQueryGroups As XmlElement
    ''' <summary>
    ''' First child of DisplayName, cast to a CDATA section, so a plain text child makes the cast
    ''' throw and leaves the cube invalid.
    ''' </summary>
    Private mvarItemName As XmlCDataSection
    ''' <summary>
    ''' True only after a non-empty name is read; RegisteredDatabase.RegisteredCubes discards cubes
    ''' where it is False.
    ''' </summary>
    Private mvarIsValidDocument As Boolean

    ''' <summary>
    ''' The collections are created empty before parsing, so each lazy property below sees Count 0
    ''' on its first read and loads from the XML.
    ''' </summary>
    Public Sub New(ByRef MyRegisteredDatabase As RegisteredDatabase, ByVal MyItemRoot As XmlElement)
        Me.mvarName = String.Empty

        Me.mvarRegisteredDatabase = MyRegisteredDatabase
        Me.mvarRegisteredMeasureGroups = New RegisteredMeasureGroups(Me)
        Me.mvarRegisteredDimensions = New RegisteredDimensions(Me)
        Me.mvarRegisteredNamedSetGroups = New RegisteredNamedSetGroups(Me)
        Me.mvarRegisteredInnerQueryGroups = New RegisteredInnerQueryGroups(Me)
        Me.mvarItemRoot = MyItemRoot

        ' Must run after mvarItemRoot and mvarRegisteredDatabase are set, because parsing reads
        ' the root and may reach Client through the database to create missing containers.
        Initialisedocument()
    End Sub

    ''' <summary>
    ''' Every exception in here is swallowed by the outer Catch, so a malformed element gives
    ''' IsValidDocument False instead of an error for the caller.
    ''' </summary>
    Private Sub InitialiseDocument()
        Try
            ' Reset first so that every early Exit Sub leaves the cube marked invalid.
            Me.mvarIsValidDocument = False

            If Me.mvarItemRoot Is Nothing Then
                Exit Sub
            End If
            If Me.mvarItemRoot.Name <> "Cube" Then
                Exit Sub
            End If
            If Me.mvarItemRoot.ChildNodes.Count <= 0 Then
                Exit Sub
            End If

            ' The loop variable is typed XmlElement, so a comment or text child of the cube makes
            ' the cast throw, and the outer Catch ends parsing with the cube invalid. If a
            ' container name appears twice, the later element is the one kept.
            For Each mychildnode As XmlElement In Me.mvarItemRoot.ChildNodes
                Select Case mychildnode.Name
                    Case "DisplayName"
                        ' An empty DisplayName element ends parsing at once, even if containers
                        ' after it have not been read yet.
                        If mychildnode.ChildNodes Is Nothing Then
                            Exit Sub
                        End If
                        If mychildnode.ChildNodes.Count <= 0 Then
                            Exit Sub
                        End If
                        Me.mvarItemName = CType(mychildnode.ChildNodes.Item(0), XmlCDataSection)

                    Case "MeasureGroups"
                        Me.mvarItemMeasureGroups = mychildnode

                    Case "Dimensions"
                        Me.mvarItemDimensions = mychildnode

                    Case "NamedSetGroups"
                        Me.mvarItemNamedSetGroups = mychildnode

                    Case "InnerQueryGroups"
                        Me.mvarItemInnerQueryGroups = mychildnode
                End Select
            Next mychildnode

            ' A cube with no DisplayName at all, such as <Cube><Dimensions/></Cube>, stays
            ' invalid.
            If Me.mvarItemName Is Nothing Then
                Exit Sub
            End If

            Me.mvarName = Me.mvarItemName.Value
            If Me.mvarName.Equals(String.Empty) = True Then
                Exit Sub
            End If

            ' Validity is settled here, before the repairs below, so a failure to create or save a
            ' missing container does not change it.
            Me.mvarIsValidDocument = True

            ' Missing containers are created in the client's measures document and appended to
            ' this cube so that later additions have a parent. MeasureGroups is not created this
            ' way. Each repair saves separately, so a cube missing all three containers causes
            ' three saves.
            If Me.mvarItemDimensions Is Nothing Then
                Try
                    ' The new element is created by Client.MeasuresDocument, so it belongs to that
                    ' document, and AppendChild below only accepts it if the cube element comes
                    ' from the same document.
                    Me.mvarItemDimensions = CType(Client.MeasuresDocument, XmlDocument).CreateElement("Dimensions")
                    ItemRoot.AppendChild(Me.mvarItemDimensions)
                    Me.Client.SaveMeasureDocument()
                Catch myNewDimensionsError As Exception
                    'No need for a handler
                End Try
            End If

            If Me.mvarItemNamedSetGroups Is Nothing Then
                Try
                    Me.mvarItemNamedSetGroups = CType(Client.MeasuresDocument, XmlDocument).CreateElement("NamedSetGroups")
                    ItemRoot.AppendChild(Me.mvarItemNamedSetGroups)
                    Me.Client.SaveMeasureDocument()
                Catch myNewNamedSetGroupsError As Exception
                    'No need for a handler
                End Try
            End If

            If Me.mvarItemInnerQueryGroups Is Nothing Then
                Try
                    Me.mvarItemInnerQueryGroups = CType(Client.MeasuresDocument, XmlDocument).CreateElement("InnerQueryGroups")
                    ItemRoot.AppendChild(Me.mvarItemInnerQueryGroups)
                    Me.Client.SaveMeasureDocument()
                Catch myNewNamedSetGroupsError As Exception
                    'No need for a handler
                End Try
            End If
        Catch myError As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Setting Name changes only the in-memory value; the DisplayName CDATA node in the XML keeps
    ''' its text.
    ''' </summary>
    Public Property Name() As String
        Get
            Return mvarName
        End Get
        Set(ByVal Value As String)
            mvarName = Value
        End Set
    End Property

    ''' <summary>
    ''' When the collection already holds items it is returned as is. Otherwise the MeasureGroups
    ''' container is parsed, so a container that yields no valid groups is parsed again on every
    ''' read.
    ''' </summary>
    Public ReadOnly Property RegisteredMeasureGroups() As RegisteredMeasureGroups
        Get
            If Me.mvarRegisteredMeasureGroups Is Nothing Then
                Me.mvarRegisteredMeasureGroups = New RegisteredMeasureGroups(Me)
            End If

            ' Once the collection has items, later changes to the XML are not picked up through
            ' this property.
            If Me.mvarRegisteredMeasureGroups.Count > 0 Then
                Return Me.mvarRegisteredMeasureGroups
            End If

            'Not loading previously loaded members
            If Me.mvarItemMeasureGroups Is Nothing Then
                Return Me.mvarRegisteredMeasureGroups
            End If
            If Me.mvarItemMeasureGroups.ChildNodes Is Nothing Then
                Return Me.mvarRegisteredMeasureGroups
            End If
            If Me.mvarItemMeasureGroups.ChildNodes.Count <= 0 Then
                Return Me.mvarRegisteredMeasureGroups
            End If

            ' There is no Try here, so a non-element child in the container throws to the caller.
            ' For example, three MeasureGroup children, one with an empty name, give a collection
            ' of two.
            For Each mychildnode As XmlElement In Me.mvarItemMeasureGroups.ChildNodes
                If mychildnode.Name.Equals("MeasureGroup") = True Then
                    Dim myMeasureGroups As New RegisteredMeasureGroup(Me, mychildnode)
                    If myMeasureGroups.IsValidDocument = True Then
                        Me.mvarRegisteredMeasureGroups.Add(myMeasureGroups)
                    End If
                End If
            Next mychildnode

            Return Me.mvarRegisteredMeasureGroups
        End Get
    End Property

    ''' <summary>
    ''' Same lazy pattern, reading Dimension elements, possibly from the empty container that
    ''' InitialiseDocument created.
    ''' </summary>
    Public ReadOnly Property RegisteredDimensions() As RegisteredDimensions
        Get
            If Me.mvarRegisteredDimensions Is Nothing Then
                Me.mvarRegisteredDimensions = New RegisteredDimensions(Me)
            End If

            If Me.mvarRegisteredDimensions.Count > 0 Then
                Return Me.mvarRegisteredDimensions
            End If

            'Not loading previously loaded members
            If Me.mvarItemDimensions Is Nothing Then
                Return Me.mvarRegisteredDimensions
            End If
            If Me.mvarItemDimensions.ChildNodes Is Nothing Then
                Return Me.mvarRegisteredDimensions
            End If
            If Me.mvarItemDimensions.ChildNodes.Count <= 0 Then
                Return Me.mvarRegisteredDimensions
            End If

            ' Example: Dimension children named "Time", "Product" and "Time" give two entries,
            ' because RegisteredDimensions.Add keeps only the first item with a given exact name.
            For Each mychildnode As XmlElement In Me.mvarItemDimensions.ChildNodes
                If mychildnode.Name.Equals("Dimension") = True Then
                    Dim myDimensions As New RegisteredDimension(Me, mychildnode)
                    If myDimensions.IsValidDocument = True Then
                        Me.mvarRegisteredDimensions.Add(myDimensions)
                    End If
                End If
            Next mychildnode

            Return Me.mvarRegisteredDimensions
        End Get
    End Property

    ''' <summary>
    ''' Same lazy pattern for NamedSetGroup elements, which are read from the container that parsing
    ''' guarantees where creation succeeded.
    ''' </summary>
    Public ReadOnly Property RegisteredNamedSetGroups() As RegisteredNamedSetGroups
        Get
            If Me.mvarRegisteredNamedSetGroups Is Nothing Then
                Me.mvarRegisteredNamedSetGroups = New RegisteredNamedSetGroups(Me)
            End If

            If Me.mvarRegisteredNamedSetGroups.Count > 0 Then
                Return Me.mvarRegisteredNamedSetGroups
            End If

            'Not loading previously loaded members
            If Me.mvarItemNamedSetGroups Is Nothing Then
                Return Me.mvarRegisteredNamedSetGroups
            End If
            If Me.mvarItemNamedSetGroups.ChildNodes Is Nothing Then
                Return Me.mvarRegisteredNamedSetGroups
            End If
            If Me.mvarItemNamedSetGroups.ChildNodes.Count <= 0 Then
                Return Me.mvarRegisteredNamedSetGroups
            End If

            For Each mychildnode As XmlElement In Me.mvarItemNamedSetGroups.ChildNodes
                If mychildnode.Name.Equals("NamedSetGroup") = True Then
                    Dim myNamedSetGroups As New RegisteredNamedSetGroup(Me, mychildnode)
                    If myNamedSetGroups.IsValidDocument = True Then
                        Me.mvarRegisteredNamedSetGroups.Add(myNamedSetGroups)
                    End If
                End If
            Next mychildnode

            Return Me.mvarRegisteredNamedSetGroups
        End Get
    End Property

    ''' <summary>
    ''' Same lazy pattern for InnerQueryGroup elements.
    ''' </summary>
    Public ReadOnly Property RegisteredInnerQueryGroups() As RegisteredInnerQueryGroups
        Get
            If Me.mvarRegisteredInnerQueryGroups Is Nothing Then
                Me.mvarRegisteredInnerQueryGroups = New RegisteredInnerQueryGroups(Me)
            End If

            If Me.mvarRegisteredInnerQueryGroups.Count > 0 Then
                Return Me.mvarRegisteredInnerQueryGroups
            End If

            'Not loading previously loaded members
            If Me.mvarItemInnerQueryGroups Is Nothing Then
                Return Me.mvarRegisteredInnerQueryGroups
            End If
            If Me.mvarItemInnerQueryGroups.ChildNodes Is Nothing Then
                Return Me.mvarRegisteredInnerQueryGroups
            End If
            If Me.mvarItemInnerQueryGroups.ChildNodes.Count <= 0 Then
                Return Me.mvarRegisteredInnerQueryGroups
            End If

            For Each mychildnode As XmlElement In Me.mvarItemInnerQueryGroups.ChildNodes
                If mychildnode.Name.Equals("InnerQueryGroup") = True Then
                    Dim myInnerQueryGroups As New RegisteredInnerQueryGroup(Me, mychildnode)
                    If myInnerQueryGroups.IsValidDocument = True Then
                        Me.mvarRegisteredInnerQueryGroups.Add(myInnerQueryGroups)
                    End If
                End If
            Next mychildnode

            Return Me.mvarRegisteredInnerQueryGroups
        End Get
    End Property

    Public ReadOnly Property IsValidDocument() As Boolean
        Get
            Return Me.mvarIsValidDocument
        End Get
    End Property

    Public ReadOnly Property RegisteredDatabase() As RegisteredDatabase
        Get
            Return Me.mvarRegisteredDatabase
        End Get
    End Property

    ''' <summary>
    ''' Resolved through the database on each call, so it throws when the cube was built with no
    ''' database.
    ''' </summary>
    Public ReadOnly Property RegisteredServer() As RegisteredServer
        Get
            Return Me.mvarRegisteredDatabase.RegisteredServer
        End Get
    End Property

    ''' <summary>
    ''' Reached through the database and its server. InitialiseDocument depends on it when it
    ''' repairs missing containers.
    ''' </summary>
    Public ReadOnly Property Client() As RegisteredClient
        Get
            Return Me.mvarRegisteredDatabase.Client
        End Get
    End Property

    ''' <summary>
    ''' These Friend accessors give code in the same assembly the raw elements. The lazily loaded
    ''' collections are not refreshed when those elements are edited.
    ''' </summary>
    Friend ReadOnly Property ItemRoot() As XmlElement
        Get
            Return Me.mvarItemRoot
        End Get
    End Property

    Friend ReadOnly Property ItemMeasureGroups() As XmlElement
        Get
            Return Me.mvarItemMeasureGroups
        End Get
    End Property

    Friend ReadOnly Property ItemDimensions() As XmlElement
        Get
            Return Me.mvarItemDimensions
        End Get
    End Property

    Friend ReadOnly Property ItemNamedSetGroups() As XmlElement
        Get
            Return Me.mvarItemNamedSetGroups
        End Get
    End Property

End Class

''' <summary>
''' Ordered list of cubes for one database. Add keeps it unique by exact name, while the string
''' indexer matches names case-insensitively.
''' </summary>
Friend Class RegisteredCubes
    Inherits BaseCollectionObject

    Private mvarDatabase As RegisteredDatabase

    Public Sub New(ByRef MyDatabase As RegisteredDatabase)
        Me.mvarDatabase = MyDatabase
    End Sub

    ''' <summary>
    ''' Appends when no cube has the same exact name and returns its new index; with two cubes
    ''' present, adding "Sales" returns 2. When the name exists, the result comes from IndexOf on
    ''' the object passed in, not on the stored cube with that name.
    ''' </summary>
    Public Function Add(ByVal MyCategory As RegisteredCube) As Integer
        If Not CheckingExistingItem(MyCategory.Name) Then
            Insert(List.Count, MyCategory)
            Return List.Count - 1
        Else
            Return IndexOf(MyCategory)
        End If
    End Function

    ''' <summary>
    ''' Places the cube at any index without the name check that Add performs.
    ''' </summary>
    Public Sub Insert(ByVal MyIndex As Integer, ByVal MyCategory As RegisteredCube)
        List.Insert(MyIndex, MyCategory)
    End Sub

    Default Public ReadOnly Property Item(ByVal Index As Integer) As RegisteredCube
        Get
            Return CType(List.Item(Index), RegisteredCube)
        End Get
    End Property
    ''' <summary>
    ''' Upper-cases both names and returns the first match, or Nothing when none matches, so "sales"
    ''' finds "Sales". A Nothing argument throws on ToUpper.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal MyNetworkName As String) As RegisteredCube
        Get
            For Each myobject As RegisteredCube In List
                If myobject.Name.ToUpper.Equals(MyNetworkName.ToUpper) = True Then
                    Return myobject
                End If
            Next myobject

            Return Nothing
        End Get
    End Property

    Public Sub Remove(ByVal Category As RegisteredCube)
        List.Remove(Category)
    End Sub

    Public Function Contains(ByVal Category As RegisteredCube) As Boolean
        Return List.Contains(Category)
    End Function

    ''' <summary>
    ''' Compares exactly, so "Sales" and "SALES" can both be added, although the string indexer only
    ''' ever returns the earlier of the two.
    ''' </summary>
    Private Function CheckingExistingItem(ByVal Key As String) As Boolean
        If Count <=0 Then Return False
        For myindex As Integer = 0 To Count - 1
            If Me.Item(myindex).Name.Equals(Key) = True Then
                Return True
            End If
        Next

        Return False
    End Function

    Public ReadOnly Property RegisteredDatabase() As RegisteredDatabase
        Get
            Return Me.mvarDatabase
        End Get
    End Property

    Public ReadOnly Property RegisteredServer() As RegisteredServer
        Get
            Return Me.mvarDatabase.RegisteredServer
        End Get
    End Property

    Public ReadOnly Property Client() As RegisteredClient
        Get
            Return Me.mvarDatabase.Client
        End Get
    End Property
End Class

''' <summary>
''' Wraps one Database element with a DisplayName and a Cubes container, and builds its cubes lazily
''' from that container.
''' </summary>
Friend Class RegisteredDatabase
    Inherits Object

    Private mvarName As String

    Private mvarRegisteredServer As RegisteredServer
    Private mvarRegisteredCubes As RegisteredCubes

    Private mvarItemRoot As XmlElement
    Private mvarItemCubes As XmlElement
    Private mvarItemName As XmlCDataSection
    Private mvarIsValidDocument As Boolean

    ''' <summary>
    ''' The cube collection is created empty before parsing, so the first read of RegisteredCubes
    ''' loads from the XML.
    ''' </summary>
    Public Sub New(ByRef MyRegisteredServer As RegisteredServer, ByVal MyItemRoot As XmlElement)
        Me.mvarName = String.Empty

        Me.mvarRegisteredServer = MyRegisteredServer
        Me.mvarRegisteredCubes = New RegisteredCubes(Me)
        Me.mvarItemRoot = MyItemRoot

        Initialisedocument()
    End Sub

    ''' <summary>
    ''' Same parsing rules as RegisteredCube, but a missing Cubes container is not created; such a
    ''' database is still valid and reports no cubes.
    ''' </summary>
    Private Sub InitialiseDocument()
        Try
            Me.mvarIsValidDocument = False

            If Me.mvarItemRoot Is Nothing Then
                Exit Sub
            End If
            If Me.mvarItemRoot.Name <> "Database" Then
                Exit Sub
            End If
            If Me.mvarItemRoot.ChildNodes.Count <= 0 Then
                Exit Sub
            End If

            ' A non-element child makes this cast throw, and the outer Catch leaves the database
            ' invalid.
            For Each mychildnode As XmlElement In Me.mvarItemRoot.ChildNodes
                Select Case mychildnode.Name
                    Case "DisplayName"
                        If mychildnode.ChildNodes Is Nothing Then
                            Exit Sub
                        End If
                        If mychildnode.ChildNodes.Count <= 0 Then
                            Exit Sub
                        End If
                        ' A text node instead of CDATA fails this cast and leaves the database
                        ' invalid.
                        Me.mvarItemName = CType(mychildnode.ChildNodes.Item(0), XmlCDataSection)

                    Case "Cubes"
                        Me.mvarItemCubes = mychildnode
                End Select
            Next mychildnode

            If Me.mvarItemName Is Nothing Then
                Exit Sub
            End If

            Me.mvarName = Me.mvarItemName.Value
            If Me.mvarName.Equals(String.Empty) = True Then
                Exit Sub
            End If

            ' Validity depends only on the name; a missing Cubes element does not affect it.
            Me.mvarIsValidDocument = True

        Catch myError As Exception
        End Try
    End Sub

    ''' <summary>
    ''' The setter changes only the in-memory name, not the XML.
    ''' </summary>
    Public Property Name() As String
        Get
            Return mvarName
        End Get
        Set(ByVal Value As String)
            mvarName = Value
        End Set
    End Property

    ''' <summary>
    ''' Each RegisteredCube constructor may append containers and save the measures document, so the
    ''' first read of this property can write to disk through the client.
    ''' </summary>
    Public ReadOnly Property RegisteredCubes() As RegisteredCubes
        Get
            If Me.mvarRegisteredCubes Is Nothing Then
                Me.mvarRegisteredCubes = New RegisteredCubes(Me)
            End If

            If Me.mvarRegisteredCubes.Count > 0 Then
                Return Me.mvarRegisteredCubes
            End If

            'Not loading previously loaded members
            If Me.mvarItemCubes Is Nothing Then
                Return Me.mvarRegisteredCubes
            End If
            If Me.mvarItemCubes.ChildNodes Is Nothing Then
                Return Me.mvarRegisteredCubes
            End If
            If Me.mvarItemCubes.ChildNodes.Count <= 0 Then
                Return Me.mvarRegisteredCubes
            End If

            ' Example: Cube children named "Sales", "Budget" and one with an empty DisplayName
            ' give two cubes. A repeated exact name is kept only once, as RegisteredCubes.Add
            ' decides.
            For Each mychildnode As XmlElement In Me.mvarItemCubes.ChildNodes
                If mychildnode.Name.Equals("Cube") = True Then
                    Dim myCubes As New RegisteredCube(Me, mychildnode)
                    If myCubes.IsValidDocument = True Then
                        Me.mvarRegisteredCubes.Add(myCubes)
                    End If
                End If
            Next mychildnode

            Return Me.mvarRegisteredCubes
        End Get
    End Property

    Public ReadOnly Property IsValidDocument() As Boolean
        Get
            Return Me.mvarIsValidDocument
        End Get
    End Property

    Public ReadOnly Property RegisteredServer() As RegisteredServer
        Get
            Return Me.mvarRegisteredServer
        End Get
    End Property

    ''' <summary>
    ''' Resolved through the server on every call; RegisteredCube.Client and the cube's container
    ''' repairs depend on this chain.
    ''' </summary>
    Public ReadOnly Property Client() As RegisteredClient
        Get
            Return Me.mvarRegisteredServer.Client
        End Get
    End Property

    Friend ReadOnly Property ItemRoot() As XmlElement
        Get
            Return Me.mvarItemRoot
        End Get
    End Property

    Friend ReadOnly Property ItemCubes() As XmlElement
        Get
            Return Me.mvarItemCubes
        End Get
    End Property

End Class

''' <summary>
''' Ordered list of databases for one server, with the same exact-name uniqueness on Add and
''' case-insensitive string lookup as RegisteredCubes.
''' </summary>
Friend Class RegisteredDatabases
    Inherits BaseCollectionObject

    Private mvarRegisteredServer As RegisteredServer

    Public Sub New(ByRef MyRegisteredServer As RegisteredServer)
        Me.mvarRegisteredServer = MyRegisteredServer
    End Sub

    ''' <summary>
    ''' Appends a database whose exact name is not present and returns its new index, Count - 1
    ''' after insertion. Otherwise it returns IndexOf of the object passed in.
    ''' </summary>
    Public Function Add(ByVal MyCategory As RegisteredDatabase) As Integer
        If Not CheckingExistingItem(MyCategory.Name) Then
            Insert(List.Count, MyCategory)
            Return List.Count - 1
        Else
            Return IndexOf(MyCategory)
        End If
    End Function

    Public Sub Insert(ByVal MyIndex As Integer, ByVal MyCategory As RegisteredDatabase)
        List.Insert(MyIndex, MyCategory)
    End Sub

    Default Public ReadOnly Property Item(ByVal Index As Integer) As RegisteredDatabase
        Get
            Return CType(List.Item(Index), RegisteredDatabase)
        End Get
    End Property
    ''' <summary>
    ''' Case-insensitive lookup returning the first match or Nothing; a Nothing argument throws on
    ''' ToUpper.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal MyNetworkName As String) As RegisteredDatabase
        Get
            For Each myobject As RegisteredDatabase In List
                If myobject.Name.ToUpper.Equals(MyNetworkName.ToUpper) = True Then
                    Return myobject
                End If
            Next myobject

            Return Nothing
        End Get
    End Property

    Public Sub Remove(ByVal Category As RegisteredDatabase)
        List.Remove(Category)
    End Sub

    Public Function Contains(ByVal Category As RegisteredDatabase) As Boolean
        Return List.Contains(Category)
    End Function

    ''' <summary>
    ''' Exact, case-sensitive name check, so names differing only in case are both accepted by Add.
    ''' </summary>
    Private Function CheckingExistingItem(ByVal Key As String) As Boolean
        If Count <=0 Then Return False
        For myindex As Integer = 0 To Count - 1
            If Me.Item(myindex).Name.Equals(Key) = True Then
                Return True
            End If
        Next

        Return False
    End Function

    Public ReadOnly Property RegisteredServer() As RegisteredServer
        Get
            Return Me.mvarRegisteredServer
        End Get
    End Property

    Public ReadOnly Property Client() As RegisteredClient
        Get
            Return Me.mvarRegisteredServer.Client
        End Get
    End Property
End Class

''' <summary>
''' Wraps one Dimension element with a DisplayName and a Hierarchies container, and builds its
''' hierarchies lazily.
''' </summary>
Friend Class RegisteredDimension
    Inherits Object

    Private mvarName As String

    Private mvarRegisteredCube As RegisteredCube
    Private mvarRegisteredHeirarchies As RegisteredHeirarchies

    Private mvarItemRoot As XmlElement
    Private mvarItemHeirarchies As XmlElement
    Private mvarItemName As XmlCDataSection
    Private mvarIsValidDocument As Boolean

    ''' <summary>
    ''' The hierarchy collection is created empty before parsing, so the first read of
    ''' RegisteredHeirarchies loads from the XML.
    ''' </summary>
    Public Sub New(ByRef MyRegisteredCube As RegisteredCube, ByVal MyItemRoot As XmlElement)
        Me.mvarName = String.Empty

        Me.mvarRegisteredCube = MyRegisteredCube
        Me.mvarRegisteredHeirarchies = New RegisteredHeirarchies(Me)
        Me.mvarItemRoot = MyItemRoot

        Initialisedocument()
    End Sub

    ''' <summary>
    ''' Same parsing rules as the cube and database: any exception or early exit leaves
    ''' IsValidDocument False, and only a non-empty CDATA name makes it True.
    ''' </summary>
    Private Sub InitialiseDocument()
        Try
            Me.mvarIsValidDocument = False

            If Me.mvarItemRoot Is Nothing Then
                Exit Sub
            End If
            If Me.mvarItemRoot.Name <> "Dimension" Then
                Exit Sub
            End If
            If Me.mvarItemRoot.ChildNodes.Count <= 0 Then
                Exit Sub
            End If

            ' A comment or text child throws on this cast, and the Catch ends parsing with the
            ' dimension invalid.
            For Each mychildnode As XmlElement In Me.mvarItemRoot.ChildNodes
                Select Case mychildnode.Name
                    Case "DisplayName"
                        If mychildnode.ChildNodes Is Nothing Then
                            Exit Sub
                        End If
                        If mychildnode.ChildNodes.Count <= 0 Then
                            Exit Sub
                        End If
                        Me.mvarItemName = CType(mychildnode.ChildNodes.Item(0), XmlCDataSection)

                    Case "Hierarchies"
                        Me.mvarItemHeirarchies = mychildnode
                End Select
            Next mychildnode

            ' A Dimension without a DisplayName is dropped by RegisteredCube.RegisteredDimensions
            ' because it stays invalid.
            If Me.mvarItemName Is Nothing Then
                Exit Sub
            End If

            Me.mvarName = Me.mvarItemName.Value
            If Me.mvarName.Equals(String.Empty) = True Then
                Exit Sub
            End If

            Me.mvarIsValidDocument = True

        Catch myError As Exception
        End Try
    End Sub

    ''' <summary>
    ''' The setter changes only the in-memory name. RegisteredDimensions compares names when adding,
    ''' so a renamed item can collide with or escape later duplicate checks.
    ''' </summary>
    Public Property Name() As String
        Get
            Return mvarName
        End Get
        Set(ByVal Value As String)
            mvarName = Value
        End Set
    End Property

    ''' <summary>
    ''' Loads Hierarchy elements only while the collection is empty, so a container with no valid
    ''' hierarchies is parsed on every read.
    ''' </summary>
    Public ReadOnly Property RegisteredHeirarchies() As RegisteredHeirarchies
        Get
            If Me.mvarRegisteredHeirarchies Is Nothing Then
                Me.mvarRegisteredHeirarchies = New RegisteredHeirarchies(Me)
            End If

            If Me.mvarRegisteredHeirarchies.Count > 0 Then
                Return Me.mvarRegisteredHeirarchies
            End If

            'Not loading previously loaded members
            If Me.mvarItemHeirarchies Is Nothing Then
                Return Me.mvarRegisteredHeirarchies
            End If
            If Me.mvarItemHeirarchies.ChildNodes Is Nothing Then
                Return Me.mvarRegisteredHeirarchies
            End If
            If Me.mvarItemHeirarchies.ChildNodes.Count <= 0 Then
                Return Me.mvarRegisteredHeirarchies
            End If

            ' No handler here, so a non-element child in Hierarchies throws to the caller.
            ' Hierarchies whose IsValidDocument is False are skipped.
            For Each mychildnode As XmlElement In Me.mvarItemHeirarchies.ChildNodes
                If mychildnode.Name.Equals("Hierarchy") = True Then
                    Dim myHeirarchies As New RegisteredHeirarchy(Me, mychildnode)
                    If myHeirarchies.IsValidDocument = True Then
                        Me.mvarRegisteredHeirarchies.Add(myHeirarchies)
                    End If
                End If
            Next mychildnode

            Return Me.mvarRegisteredHeirarchies
        End Get
    End Property

    Public ReadOnly Property IsValidDocument() As Boolean
        Get
            Return Me.mvarIsValidDocument
        End Get
    End Property

    Public ReadOnly Property RegisteredCube() As RegisteredCube
        Get
            Return Me.mvarRegisteredCube
        End Get
    End Property

    Public ReadOnly Property RegisteredDatabase() As RegisteredDatabase
        Get
            Return Me.mvarRegisteredCube.RegisteredDatabase
        End Get
    End Property

    Public ReadOnly Property RegisteredServer() As RegisteredServer
        Get
            Return Me.mvarRegisteredCube.RegisteredServer
        End Get
    End Property

    ''' <summary>
    ''' Resolved through the cube, database and server on each call.
    ''' </summary>
    Public ReadOnly Property Client() As RegisteredClient
        Get
            Return Me.mvarRegisteredCube.Client
        End Get
    End Property

    Friend ReadOnly Property ItemRoot() As XmlElement
        Get
            Return Me.mvarItemRoot
        End Get
    End Property

    Friend ReadOnly Property ItemHeirarchies() As XmlElement
        Get
            Return Me.mvarItemHeirarchies
        End Get
    End Property

End Class

''' <summary>
''' Ordered list of dimensions for one cube; RegisteredCube.RegisteredDimensions fills it through
''' Add.
''' </summary>
Friend Class RegisteredDimensions
    Inherits BaseCollectionObject

    Private mvarRegisteredCube As RegisteredCube

    Public Sub New(ByRef MyRegisteredCube As RegisteredCube)
        Me.mvarRegisteredCube = MyRegisteredCube
    End Sub

    ''' <summary>
    ''' Appends a dimension whose exact name is not present and returns its index; with "Time"
    ''' stored, adding "Product" returns 1. Adding another "Time" returns IndexOf of the new object.
    ''' </summary>
    Public Function Add(ByVal MyCategory As RegisteredDimension) As Integer
        If Not CheckingExistingItem(MyCategory.Name) Then
            Insert(List.Count, MyCategory)
            Return List.Count - 1
        Else
            Return IndexOf(MyCategory)
        End If
    End Function

    ''' <summary>
    ''' No name check, so callers can place duplicates at any position.
    ''' </summary>
    Public Sub Insert(ByVal MyIndex As Integer, ByVal MyCategory As RegisteredDimension)
        List.Insert(MyIndex, MyCategory)
    End Sub

    Default Public ReadOnly Property Item(ByVal Index As Integer) As RegisteredDimension
        Get
            Return CType(List.Item(Index), RegisteredDimension)
        End Get
    End Property
    ''' <summary>
    ''' Case-insensitive lookup, so "time" finds "Time". It returns Nothing when nothing matches and
    ''' throws for a Nothing name.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal MyNetworkName As String) As RegisteredDimension
        Get
            For Each myobject As RegisteredDimension In List
                If myobject.Name.ToUpper.Equals(MyNetworkName.ToUpper) = True Then
                    Return myobject
                End If
            Next myobject

            Return Nothing
        End Get
    End Property

    Public Sub Remove(ByVal Category As RegisteredDimension)
        List.Remove(Category)
    End Sub

    Public Function Contains(ByVal Category As RegisteredDimension) As Boolean
        Return List.Contains(Category)
    End Function

    ''' <summary>
    ''' Exact comparison over all items, used only by Add.
    ''' </summary>
    Private Function CheckingExistingItem(ByVal Key As String) As Boolean
        If Count <=0 Then Return False
        For myindex As Integer = 0 To Count - 1
            If Me.Item(myindex).Name.Equals(Key) = True Then
                Return True
            End If
        Next

        Return False
    End Function

    Public ReadOnly Property RegisteredCube() As RegisteredCube
        Get
            Return Me.mvarRegisteredCube
        End Get
    End Property

    Public ReadOnly Property RegisteredDatabase() As RegisteredDatabase
        Get
            Return Me.mvarRegisteredCube.RegisteredDatabase
        End Get
    End Property

    Public ReadOnly Property RegisteredServer() As RegisteredServer
        Get
            Return Me.mvarRegisteredCube.RegisteredServer
        End Get
    End Property

    ''' <summary>
    ''' Resolved through the owning cube on every call.
    ''' </summary>
    Public ReadOnly Property Client() As RegisteredClient
        Get
            Return Me.mvarRegisteredCube.Client
        End Get
    End Property
End Class
