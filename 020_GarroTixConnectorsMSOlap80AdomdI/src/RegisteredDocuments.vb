' Wraps elements of an XML registration document as objects for OLAP servers, and for members and
' sets under a hierarchy, plus collections of each. Each item class keeps a reference to its XML
' element and parses it once in its constructor. It caches CDATA node references and string
' copies, and sets IsValidDocument only when every required value is present. Members and sets
' lacking a GUID get one written into the client's measures document, which is then saved. Servers
' build their database collection lazily from the Databases child element. The collections refuse
' duplicates by name when adding, and their string indexers look items up ignoring case.
Imports System.Xml

''' <summary>
''' One Member element: display name, parent member, level unique name and MDX command, plus a GUID
''' that defaults to the display name. It reaches server, database, cube and dimension through the
''' owning hierarchy.
''' </summary>
Friend Class RegisteredMember
	Private mvarGUID As String = ""
	Private mvarLevelName As String
	Private mvarParentName As String = String.Empty
	Private mvarName As String = String.Empty
	Private mvarMdxCommand As String = String.Empty
	Private mvarRegisteredHeirarchy As RegisteredHeirarchy
	Private mvarItemRoot As XmlElement
	''' <summary>
	''' These hold the CDATA nodes themselves rather than copies, so assigning to their Value edits
	''' the loaded XML document in place, as the GUID backfill does.
	''' </summary>
	Private mvarItemGUID As XmlCDataSection
	Private mvarItemName As XmlCDataSection
	Private mvarItemParent As XmlCDataSection
	Private mvarItemLevel As XmlCDataSection
	Private mvarItemMdxCommand As XmlCDataSection
	''' <summary>
	''' Becomes True only when InitialiseDocument reaches its final statement, so any early exit or
	''' swallowed exception leaves it False.
	''' </summary>
	Private mvarIsValidDocument As Boolean
	Public Sub New(ByRef MyRegisteredHeirarchy As RegisteredHeirarchy, ByVal MyItemRoot As XmlElement)
		MyBase.New()
		Me.mvarLevelName = String.Empty
		mvarRegisteredHeirarchy = MyRegisteredHeirarchy
		mvarItemRoot = MyItemRoot
		InitialiseDocument()
	End Sub
	''' <summary>
	''' Runs once from the constructor, so the constructor needs a RegisteredHeirarchy that can
	''' already reach its Client if a GUID has to be written. Any exception is caught and only
	''' leaves the member invalid.
	''' </summary>
	Private Sub InitialiseDocument()
		Try
			Dim bolSave As Boolean = False
			mvarIsValidDocument = False
			If mvarItemRoot Is Nothing Then Exit Sub
			If mvarItemRoot.Name <> "Member" Then Exit Sub
			If mvarItemRoot.ChildNodes.Count <= 0 Then Exit Sub
			Dim XmlChild As XmlElement
			' Every child node must be an element and every value node a CDATA section, or the
			' cast throws and the outer Catch leaves the member invalid.
			For Each XmlChild In mvarItemRoot.ChildNodes
				Select Case XmlChild.Name
					Case "GUID"
						' A recognised child element with no content ends parsing at once, so an
						' empty GUID element makes the whole member invalid, not just GUID-less.
						If XmlChild.ChildNodes Is Nothing Then Exit Sub
						If XmlChild.ChildNodes.Count <= 0 Then Exit Sub
						mvarItemGUID = XmlChild.ChildNodes(0)
					Case "DisplayName"
						If XmlChild.ChildNodes Is Nothing Then Exit Sub
						If XmlChild.ChildNodes.Count <= 0 Then Exit Sub
						mvarItemName = XmlChild.ChildNodes(0)
					Case "ParentMember"
						If XmlChild.ChildNodes Is Nothing Then Exit Sub
						If XmlChild.ChildNodes.Count <= 0 Then Exit Sub
						mvarItemParent = XmlChild.ChildNodes(0)
					Case "LevelUniqueName"
						If XmlChild.ChildNodes Is Nothing Then Exit Sub
						If XmlChild.ChildNodes.Count <= 0 Then Exit Sub
						mvarItemLevel = XmlChild.ChildNodes(0)
					Case "MdxCommand"
						If XmlChild.ChildNodes Is Nothing Then Exit Sub
						If XmlChild.ChildNodes.Count <= 0 Then Exit Sub
						mvarItemMdxCommand = XmlChild.ChildNodes(0)
				End Select
			Next XmlChild
			' Strings are copied as each check passes, so an invalid member may still expose a
			' Name or ParentName even though a later check failed.
			If mvarItemName Is Nothing Then Exit Sub
			mvarName = mvarItemName.Value
			If mvarItemParent Is Nothing Then Exit Sub
			mvarParentName = mvarItemParent.Value
			If mvarItemLevel Is Nothing Then Exit Sub
			mvarLevelName = mvarItemLevel.Value
			' Name, parent and level must all be non-empty, and the MDX command after them, before
			' the member counts as valid.
			If mvarName.Equals(String.Empty) = True Then Exit Sub
			If mvarParentName.Equals(String.Empty) = True Then Exit Sub
			If mvarLevelName.Equals(String.Empty) = True Then Exit Sub
			If mvarItemMdxCommand Is Nothing Then Exit Sub
			If mvarItemMdxCommand.Value.Equals(String.Empty) = True Then Exit Sub
			mvarMdxCommand = mvarItemMdxCommand.Value
			' Backfill: a Member with DisplayName "Total Sales" and no GUID element gets a new
			' GUID element holding a "Total Sales" CDATA node, and the measures document is saved
			' once below.
			If mvarItemGUID Is Nothing Then
				' A failure here is swallowed with bolSave still False, so the member stays valid
				' even though nothing was written or saved.
				Try
					Dim tmpXmlGUIDRoot As XmlElement
					tmpXmlGUIDRoot = Me.Client.MeasuresDocument.CreateElement("GUID")
					mvarItemRoot.AppendChild(tmpXmlGUIDRoot)
					mvarItemGUID = Me.Client.MeasuresDocument.CreateCDataSection(mvarName)
					tmpXmlGUIDRoot.AppendChild(mvarItemGUID)
					bolSave = True
				Catch ex As Exception
				End Try
			ElseIf mvarItemGUID.Value.Equals(String.Empty) Then
				mvarItemGUID.Value = mvarName
				bolSave = True
			Else
				' Only an existing non-empty GUID is copied into mvarGUID. In the two backfill
				' branches it stays empty and the GUID property falls back to the name, which
				' matches what was just written.
				mvarGUID = mvarItemGUID.Value
			End If
			' Saving happens only when the document was changed, so loading items that already
			' have GUIDs causes no writes.
			If bolSave Then
				Me.Client.SaveMeasureDocument()
			End If
			mvarIsValidDocument = True
		Catch ex As Exception
		End Try
	End Sub

	''' <summary>
	''' Returns the stored GUID or, when that is empty, the current Name, caching it on first read.
	''' A later change to Name does not change an already cached GUID.
	''' </summary>
	Public ReadOnly Property GUID() As String
		Get
			If mvarGUID Is Nothing Then mvarGUID = ""
			If mvarGUID = "" Then mvarGUID = mvarName
			Return mvarGUID
		End Get
	End Property
	Public Property LevelName() As String
		Get
			Return mvarLevelName
		End Get
		Set(ByVal Value As String)
			mvarLevelName = Value
		End Set
	End Property
	Public Property ParentName() As String
		'returns the parent name for the member instance.
		Get
			Return mvarParentName
		End Get
		Set(ByVal Value As String)
			mvarParentName = Value
		End Set
	End Property
	Public Property Name() As String
		Get
			Return mvarName
		End Get
		Set(ByVal Value As String)
			mvarName = Value
		End Set
	End Property
	Public Property MdxCommand() As String
		Get
			Return mvarMdxCommand
		End Get
		Set(ByVal Value As String)
			mvarMdxCommand = Value
		End Set
	End Property
	Public ReadOnly Property IsValidDocument() As Boolean
		Get
			Return mvarIsValidDocument
		End Get
	End Property
	Public ReadOnly Property RegisteredHeirarchy() As RegisteredHeirarchy
		Get
			Return mvarRegisteredHeirarchy
		End Get
	End Property
	''' <summary>
	''' These navigation properties all delegate to the owning hierarchy and would throw if it were
	''' Nothing.
	''' </summary>
	Public ReadOnly Property RegisteredDimension() As RegisteredDimension
		Get
			Return mvarRegisteredHeirarchy.RegisteredDimension
		End Get
	End Property
	Public ReadOnly Property RegisteredCube() As RegisteredCube
		Get
			Return mvarRegisteredHeirarchy.RegisteredCube
		End Get
	End Property
	Public ReadOnly Property RegisteredDatabase() As RegisteredDatabase
		Get
			Return mvarRegisteredHeirarchy.RegisteredDatabase
		End Get
	End Property
	Public ReadOnly Property RegisteredServer() As RegisteredServer
		Get
			Return mvarRegisteredHeirarchy.RegisteredServer
		End Get
	End Property
	Public ReadOnly Property Client() As RegisteredClient
		Get
			Return mvarRegisteredHeirarchy.Client
		End Get
	End Property
	Friend ReadOnly Property ItemRoot() As XmlElement
		Get
			Return mvarItemRoot
		End Get
	End Property
End Class
''' <summary>
''' Ordered collection of RegisteredMember objects for one hierarchy, built on
''' BaseCollectionObject's List.
''' </summary>
Friend Class RegisteredMembers
	Inherits BaseCollectionObject
	Private mvarRegisteredHeirarchy As RegisteredHeirarchy
	Public Sub New(ByRef MyRegisteredHeirarchy As RegisteredHeirarchy)
		MyBase.New()
		mvarRegisteredHeirarchy = MyRegisteredHeirarchy
	End Sub
	''' <summary>
	''' Appends at the end and returns the new index. With two members held, adding a third with a
	''' new name inserts at 2 and returns 2.
	''' </summary>
	Public Function Add(ByVal MyCategory As RegisteredMember) As Integer
		If CheckingExistingItem(MyCategory.Name) = False Then
			Insert(List.Count, MyCategory)
			Return List.Count - 1 ' index
		Else
			' For a duplicate, the new instance is not stored, and the index of the member
			' already held is returned.
			Return IndexOf(Me.Item(MyCategory.Name))
		End If
	End Function
	Public Sub Insert(ByVal MyIndex As Integer, ByVal MyCategory As RegisteredMember)
		List.Insert(MyIndex, MyCategory)
	End Sub
	Default Public ReadOnly Property Item(ByVal Index As Integer) As RegisteredMember
		Get
			Return CType(List(Index), RegisteredMember)
		End Get
	End Property
	''' <summary>
	''' Linear search comparing upper-cased names, returning the first match or Nothing. Add relies
	''' on it to find the index of an existing duplicate.
	''' </summary>
	Default Public ReadOnly Property Item(ByVal MyNetworkName As String) As RegisteredMember
		Get
			For Each tmpObject As RegisteredMember In List
				If tmpObject.Name.ToUpper.Equals(MyNetworkName.ToUpper) = True Then
					Return tmpObject
				End If
			Next tmpObject
			Return Nothing
		End Get
	End Property
	Public Sub Remove(ByVal Category As RegisteredMember)
		List.Remove(Category)
	End Sub
	Public Function Contains(ByVal Category As RegisteredMember) As Boolean
		Return List.Contains(Category)
	End Function
	''' <summary>
	''' Compares names exactly with case. So "Sales" and "SALES" can both be added, while
	''' Item("sales") always returns whichever came first.
	''' </summary>
	Private Function CheckingExistingItem(ByVal Key As String) As Boolean
		If Count <= 0 Then Return False
		Dim I As Integer
		Dim tmpRegisteredMember As RegisteredMember
		For I = 0 To Count - 1
			tmpRegisteredMember = Item(I)
			If tmpRegisteredMember.Name.Equals(Key) = True Then Return True
		Next I
		Return False
	End Function
	Public ReadOnly Property RegisteredHeirarchy() As RegisteredHeirarchy
		'This will allow members to have a parent list without duplicate properties
		Get
			Return mvarRegisteredHeirarchy
		End Get
	End Property
	Public ReadOnly Property RegisteredDimension() As RegisteredDimension
		'This will allow members to have a parent list without duplicate properties
		Get
			Return mvarRegisteredHeirarchy.RegisteredDimension
		End Get
	End Property
	Public ReadOnly Property RegisteredCube() As RegisteredCube
		'This will allow members to have a parent list without duplicate properties
		Get
			Return mvarRegisteredHeirarchy.RegisteredCube
		End Get
	End Property
	Public ReadOnly Property RegisteredDatabase() As RegisteredDatabase
		'This will allow members to have a parent list without duplicate properties
		Get
			Return mvarRegisteredHeirarchy.RegisteredDatabase
		End Get
	End Property
	Public ReadOnly Property RegisteredServer() As RegisteredServer
		'This will allow members to have a parent list without duplicate properties
		Get
			Return mvarRegisteredHeirarchy.RegisteredServer
		End Get
	End Property
	Public ReadOnly Property Client() As RegisteredClient
		Get
			Return mvarRegisteredHeirarchy.Client
		End Get
	End Property
End Class
''' <summary>
''' One Server element: a display name plus a lazily built collection of its databases, and the root
''' from which the other registered objects reach the client.
''' </summary>
Friend Class RegisteredServer
	Private mvarName As String = String.Empty
	'maintain a local reference to the parent object
	Private mvarClient As RegisteredClient
	Private mvarRegisteredDatabases As RegisteredDatabases
	'stores a reference to the document root
	Private mvarItemRoot As XmlElement
	'checks for validity
	Private mvarIsValidDocument As Boolean = False
	'map file to object
	Private mvarItemDatabases As XmlElement
	Private mvarItemName As XmlCDataSection

	Public Sub New(ByRef MyClient As RegisteredClient, ByVal MyItemRoot As XmlElement)
		MyBase.New()
		mvarClient = MyClient
		' The collection is created empty here and filled from XML only on first access of
		' RegisteredDatabases.
		mvarRegisteredDatabases = New RegisteredDatabases(Me)
		mvarItemRoot = MyItemRoot
		InitialiseDocument()
	End Sub
	''' <summary>
	''' Validity depends only on a non-empty DisplayName. A missing Databases element still leaves
	''' the server valid, just with no databases.
	''' </summary>
	Private Sub InitialiseDocument()
		Try
			mvarIsValidDocument = False
			If mvarItemRoot Is Nothing Then Exit Sub
			If mvarItemRoot.Name <> "Server" Then Exit Sub
			If mvarItemRoot.ChildNodes.Count <= 0 Then Exit Sub
			Dim XmlChild As XmlElement
			For Each XmlChild In mvarItemRoot.ChildNodes
				Select Case XmlChild.Name
					Case "DisplayName"
						If XmlChild.ChildNodes Is Nothing Then Exit Sub
						If XmlChild.ChildNodes.Count <= 0 Then Exit Sub
						mvarItemName = XmlChild.ChildNodes(0)
					Case "Databases"
						mvarItemDatabases = XmlChild
				End Select
			Next XmlChild
			If mvarItemName Is Nothing Then Exit Sub
			mvarName = mvarItemName.Value
			If mvarName.Equals(String.Empty) = True Then Exit Sub
			mvarIsValidDocument = True
		Catch ex As Exception
		End Try
	End Sub
	Public Property Name() As String
		Get
			Return mvarName
		End Get
		Set(ByVal Value As String)
			mvarName = Value
		End Set
	End Property
	Public ReadOnly Property IsValidDocument() As Boolean
		Get
			Return mvarIsValidDocument
		End Get
	End Property
	''' <summary>
	''' Builds the database collection from the Databases element on demand and skips Database
	''' elements that fail their own validation.
	''' </summary>
	Public ReadOnly Property RegisteredDatabases() As RegisteredDatabases
		Get
			If mvarRegisteredDatabases Is Nothing Then
				mvarRegisteredDatabases = New RegisteredDatabases(Me)
			End If
			' A non-empty collection is returned as is, so later XML edits are not picked up. An
			' empty result, for example when no database is valid, triggers a fresh scan on every
			' read.
			If mvarRegisteredDatabases.Count > 0 Then Return mvarRegisteredDatabases
			If mvarItemDatabases Is Nothing Then Return mvarRegisteredDatabases
			If mvarItemDatabases.ChildNodes Is Nothing Then Return mvarRegisteredDatabases
			If mvarItemDatabases.ChildNodes.Count <= 0 Then Return mvarRegisteredDatabases
			Dim XmlChild As XmlElement
			Dim tmpRegisteredDatabase As RegisteredDatabase
			For Each XmlChild In mvarItemDatabases.ChildNodes
				' Children with any other element name are ignored, but a non-element child node
				' makes the loop's cast throw out of the getter.
				If XmlChild.Name.Equals("Database") = True Then
					tmpRegisteredDatabase = New RegisteredDatabase(Me, XmlChild)
					If tmpRegisteredDatabase.IsValidDocument = True Then
						' Add drops a database whose name is already held, so duplicate Database
						' elements yield one entry.
						mvarRegisteredDatabases.Add(tmpRegisteredDatabase)
					End If
				End If
			Next XmlChild
			Return mvarRegisteredDatabases
		End Get
	End Property
	Public ReadOnly Property Client() As RegisteredClient
		'returns a local reference to a parent object
		Get
			Return mvarClient
		End Get
	End Property
	Friend ReadOnly Property ItemRoot() As XmlElement
		Get
			Return mvarItemRoot
		End Get
	End Property
	''' <summary>
	''' Exposes the Databases element so other code can work on it directly, for example appending
	''' new Database elements.
	''' </summary>
	Friend ReadOnly Property ItemDatabases() As XmlElement
		Get
			Return mvarItemDatabases
		End Get
	End Property
End Class
''' <summary>
''' Ordered collection of RegisteredServer objects for one client.
''' </summary>
Friend Class RegisteredServers
	Inherits BaseCollectionObject
	'maintain a local reference to the parent object
	Private mvarClient As RegisteredClient
	Public Sub New(ByRef MyClient As RegisteredClient)
		MyBase.New()
		mvarClient = MyClient
	End Sub
	''' <summary>
	''' Appends at the end and returns the new index. For a name already held, nothing is stored and
	''' the existing index is returned.
	''' </summary>
	Public Function Add(ByVal MyCategory As RegisteredServer) As Integer
		If CheckingExistingItem(MyCategory.Name) = False Then
			Insert(List.Count, MyCategory)
			Return List.Count - 1 ' index
		Else
			Return IndexOf(Me.Item(MyCategory.Name))
		End If
	End Function
	Public Sub Insert(ByVal MyIndex As Integer, ByVal MyCategory As RegisteredServer)
		List.Insert(MyIndex, MyCategory)
	End Sub
	Default Public ReadOnly Property Item(ByVal Index As Integer) As RegisteredServer
		Get
			Return CType(List(Index), RegisteredServer)
		End Get
	End Property
	''' <summary>
	''' Case-insensitive linear search returning the first server whose name matches, or Nothing.
	''' </summary>
	Default Public ReadOnly Property Item(ByVal MyNetworkName As String) As RegisteredServer
		Get
			For Each tmpObject As RegisteredServer In List
				If tmpObject.Name.ToUpper.Equals(MyNetworkName.ToUpper) = True Then
					Return tmpObject
				End If
			Next tmpObject
			Return Nothing
		End Get
	End Property
	Public Sub Remove(ByVal Category As RegisteredServer)
		List.Remove(Category)
	End Sub
	Public Function Contains(ByVal Category As RegisteredServer) As Boolean
		Return List.Contains(Category)
	End Function
	''' <summary>
	''' Unlike the member and set collections, this duplicate check ignores case, so "OLAP1" and
	''' "olap1" count as the same server.
	''' </summary>
	Private Function CheckingExistingItem(ByVal Key As String) As Boolean
		If Count <= 0 Then Return False
		Dim I As Integer
		Dim tmpRegisteredServer As RegisteredServer
		For I = 0 To Count - 1
			tmpRegisteredServer = Item(I)
			If tmpRegisteredServer.Name.ToUpper.Equals(Key.ToUpper) = True Then Return True
		Next I
		Return False
	End Function
	Public ReadOnly Property Client() As RegisteredClient
		Get
			Return mvarClient
		End Get
	End Property
End Class
''' <summary>
''' One Set element under a hierarchy, parsed like a member but with no parent or level, only a
''' display name, MDX command and GUID.
''' </summary>
Friend Class RegisteredSet
	Private mvarGUID As String = ""
	Private mvarName As String = String.Empty
	Private mvarMdxCommand As String = String.Empty
	Private mvarRegisteredHeirarchy As RegisteredHeirarchy
	Private mvarItemRoot As XmlElement
	Private mvarItemName As XmlCDataSection
	Private mvarItemMdxCommand As XmlCDataSection
	Private mvarItemGUID As XmlCDataSection
	''' <summary>
	''' Set to True only on the last line of InitialiseDocument, after the name and MDX command
	''' checks pass and any GUID backfill is done.
	''' </summary>
	Private mvarIsValidDocument As Boolean
	Public Sub New(ByRef MyRegisteredHeirarchy As RegisteredHeirarchy, ByVal MyItemRoot As XmlElement)
		MyBase.New()
		mvarRegisteredHeirarchy = MyRegisteredHeirarchy
		mvarItemRoot = MyItemRoot
		InitialiseDocument()
	End Sub
	''' <summary>
	''' Requires a non-empty DisplayName and MdxCommand. As with members, a missing or empty GUID is
	''' filled with the name and the measures document is saved.
	''' </summary>
	Private Sub InitialiseDocument()
		Try
			Dim bolSave As Boolean = False
			mvarIsValidDocument = False
			If mvarItemRoot Is Nothing Then Exit Sub
			If mvarItemRoot.Name <> "Set" Then Exit Sub
			If mvarItemRoot.ChildNodes.Count <= 0 Then Exit Sub
			Dim XmlChild As XmlElement
			For Each XmlChild In mvarItemRoot.ChildNodes
				Select Case XmlChild.Name
					Case "GUID"
						' An empty GUID, DisplayName or MdxCommand element stops parsing, leaving
						' the set invalid.
						If XmlChild.ChildNodes Is Nothing Then Exit Sub
						If XmlChild.ChildNodes.Count <= 0 Then Exit Sub
						mvarItemGUID = XmlChild.ChildNodes(0)
					Case "DisplayName"
						If XmlChild.ChildNodes Is Nothing Then Exit Sub
						If XmlChild.ChildNodes.Count <= 0 Then Exit Sub
						mvarItemName = XmlChild.ChildNodes(0)
					Case "MdxCommand"
						If XmlChild.ChildNodes Is Nothing Then Exit Sub
						If XmlChild.ChildNodes.Count <= 0 Then Exit Sub
						mvarItemMdxCommand = XmlChild.ChildNodes(0)
				End Select
			Next XmlChild
			If mvarItemName Is Nothing Then Exit Sub
			mvarName = mvarItemName.Value
			If mvarName.Equals(String.Empty) = True Then Exit Sub
			If mvarItemMdxCommand Is Nothing Then Exit Sub
			If mvarItemMdxCommand.Value.Equals(String.Empty) = True Then Exit Sub
			mvarMdxCommand = mvarItemMdxCommand.Value
			' A missing GUID element is created under the Set element with the name as its CDATA.
			' Failure is swallowed, which leaves the set valid but unsaved.
			If mvarItemGUID Is Nothing Then
				Try
					Dim tmpXmlGUIDRoot As XmlElement
					tmpXmlGUIDRoot = Me.Client.MeasuresDocument.CreateElement("GUID")
					mvarItemRoot.AppendChild(tmpXmlGUIDRoot)
					mvarItemGUID = Me.Client.MeasuresDocument.CreateCDataSection(mvarName)
					tmpXmlGUIDRoot.AppendChild(mvarItemGUID)
					bolSave = True
				Catch ex As Exception
				End Try
			ElseIf mvarItemGUID.Value.Equals(String.Empty) Then
				mvarItemGUID.Value = mvarName
				bolSave = True
			Else
				mvarGUID = mvarItemGUID.Value
			End If
			If bolSave Then
				Me.Client.SaveMeasureDocument()
			End If
			mvarIsValidDocument = True
		Catch ex As Exception
		End Try
	End Sub

	''' <summary>
	''' Falls back to Name when no stored GUID exists, matching the value the backfill writes into
	''' the document.
	''' </summary>
	Public ReadOnly Property GUID() As String
		Get
			If mvarGUID Is Nothing Then mvarGUID = ""
			If mvarGUID = "" Then mvarGUID = mvarName
			Return mvarGUID
		End Get
	End Property
	Public Property Name() As String
		Get
			Return mvarName
		End Get
		Set(ByVal Value As String)
			mvarName = Value
		End Set
	End Property
	Public Property MdxCommand() As String
		Get
			Return mvarMdxCommand
		End Get
		Set(ByVal Value As String)
			mvarMdxCommand = Value
		End Set
	End Property
	Public ReadOnly Property IsValidDocument() As Boolean
		Get
			Return mvarIsValidDocument
		End Get
	End Property
	Public ReadOnly Property RegisteredHeirarchy() As RegisteredHeirarchy
		Get
			Return mvarRegisteredHeirarchy
		End Get
	End Property
	Public ReadOnly Property RegisteredDimension() As RegisteredDimension
		Get
			Return mvarRegisteredHeirarchy.RegisteredDimension
		End Get
	End Property
	Public ReadOnly Property RegisteredCube() As RegisteredCube
		Get
			Return mvarRegisteredHeirarchy.RegisteredCube
		End Get
	End Property
	Public ReadOnly Property RegisteredDatabase() As RegisteredDatabase
		Get
			Return mvarRegisteredHeirarchy.RegisteredDatabase
		End Get
	End Property
	Public ReadOnly Property RegisteredServer() As RegisteredServer
		Get
			Return mvarRegisteredHeirarchy.RegisteredServer
		End Get
	End Property
	Public ReadOnly Property Client() As RegisteredClient
		Get
			Return mvarRegisteredHeirarchy.Client
		End Get
	End Property
	Friend ReadOnly Property ItemRoot() As XmlElement
		Get
			Return mvarItemRoot
		End Get
	End Property
End Class
''' <summary>
''' Ordered collection of RegisteredSet objects for one hierarchy, with the same add and lookup
''' rules as the member collection.
''' </summary>
Friend Class RegisteredSets
	Inherits BaseCollectionObject
	Private mvarRegisteredHeirarchy As RegisteredHeirarchy
	Public Sub New(ByRef MyRegisteredHeirarchy As RegisteredHeirarchy)
		MyBase.New()
		mvarRegisteredHeirarchy = MyRegisteredHeirarchy
	End Sub
	''' <summary>
	''' Returns the index of the new set, or the index of the set already held under the same name
	''' when the name is a duplicate.
	''' </summary>
	Public Function Add(ByVal MyCategory As RegisteredSet) As Integer
		If CheckingExistingItem(MyCategory.Name) = False Then
			Insert(List.Count, MyCategory)
			Return List.Count - 1 ' index
		Else
			Return IndexOf(Me.Item(MyCategory.Name))
		End If
	End Function
	Public Sub Insert(ByVal MyIndex As Integer, ByVal MyCategory As RegisteredSet)
		List.Insert(MyIndex, MyCategory)
	End Sub
	Default Public ReadOnly Property Item(ByVal Index As Integer) As RegisteredSet
		Get
			Return CType(List(Index), RegisteredSet)
		End Get
	End Property
	''' <summary>
	''' First set whose upper-cased name matches the key, or Nothing when none does.
	''' </summary>
	Default Public ReadOnly Property Item(ByVal MyNetworkName As String) As RegisteredSet
		Get
			For Each tmpObject As RegisteredSet In List
				If tmpObject.Name.ToUpper.Equals(MyNetworkName.ToUpper) = True Then
					Return tmpObject
				End If
			Next tmpObject
			Return Nothing
		End Get
	End Property
	Public Sub Remove(ByVal Category As RegisteredSet)
		List.Remove(Category)
	End Sub
	Public Function Contains(ByVal Category As RegisteredSet) As Boolean
		Return List.Contains(Category)
	End Function
	''' <summary>
	''' Exact, case-sensitive name match, while the string indexer ignores case, so names that
	''' differ only in case are stored separately.
	''' </summary>
	Private Function CheckingExistingItem(ByVal Key As String) As Boolean
		If Count <= 0 Then Return False
		Dim I As Integer
		Dim tmpRegisteredSet As RegisteredSet
		For I = 0 To Count - 1
			tmpRegisteredSet = Item(I)
			If tmpRegisteredSet.Name.Equals(Key) = True Then Return True
		Next I
		Return False
	End Function
	Public ReadOnly Property RegisteredHeirarchy() As RegisteredHeirarchy
		'This will allow sets to have a parent list without duplicate properties
		Get
			Return mvarRegisteredHeirarchy
		End Get
	End Property
	Public ReadOnly Property RegisteredDimension() As RegisteredDimension
		'This will allow sets to have a parent list without duplicate properties
		Get
			Return mvarRegisteredHeirarchy.RegisteredDimension
		End Get
	End Property
	Public ReadOnly Property RegisteredCube() As RegisteredCube
		'This will allow sets to have a parent list without duplicate properties
		Get
			Return mvarRegisteredHeirarchy.RegisteredCube
		End Get
	End Property
	Public ReadOnly Property RegisteredDatabase() As RegisteredDatabase
		'This will allow Sets to have a parent list without duplicate properties
		Get
			Return mvarRegisteredHeirarchy.RegisteredDatabase
		End Get
	End Property
	Public ReadOnly Property RegisteredServer() As RegisteredServer
		'This will allow Sets to have a parent list without duplicate properties
		Get
			Return mvarRegisteredHeirarchy.RegisteredServer
		End Get
	End Property
	''' <summary>
	''' Delegates to the hierarchy, so items and their collection share the same client and thus the
	''' same measures document.
	''' </summary>
	Public ReadOnly Property Client() As RegisteredClient
		Get
			Return mvarRegisteredHeirarchy.Client
		End Get
	End Property
End Class
