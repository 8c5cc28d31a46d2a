' Wraps one Hierarchy element of the XML document, reading its display name and remembering its
' Members and Sets child elements when constructed. The constructor stores the owning dimension,
' creates empty member and set collections and then parses the node; IsValidDocument is True only
' if parsing reached a non-empty display name. Members and sets are built from the remembered
' elements on the first read of RegisteredMembers or RegisteredSets, and each keeps only the
' children whose own parsing marked them valid.
Option Strict On
Option Explicit On 
Imports System
Imports System.Xml

Friend Class RegisteredHeirarchy
	'This object is wrapped for a "Hierarchy" node of the xmldocument
	' The node takes the form <Hierarchy><DisplayName>**Hierarchy's name**</DisplayName><Members>...</Members><Sets>...</Sets></Hierarchy>
	
	Dim mvarName As String = String.Empty
	Private mvarRegisteredDimension As RegisteredDimension
	
	Dim mvarRegisteredMembers As RegisteredMembers
	Dim mvarRegisteredSets As RegisteredSets
	
	
	Private mvarItemRoot As XmlElement ' The "Hierarchy" node in the document
	Private mvarItemMembers As XmlElement ' The "Members" node in the document
	Private mvarItemSets As XmlElement ' The "Sets" node in the document
	
	Private mvarItemName As XmlCDataSection ' The Actual value
	
	Private mvarIsValidDocument As Boolean
	
	Public Sub New(ByRef MyRegisteredDimension As RegisteredDimension, MyItemRoot As XmlElement)
		MyBase.New()
		mvarRegisteredDimension = MyRegisteredDimension
		mvarRegisteredMembers = New RegisteredMembers(Me)
		mvarRegisteredSets = New RegisteredSets(Me)
		
		mvarItemRoot = MyItemRoot
		
		
		InitialiseDocument()
	End Sub
	
	Private Sub InitialiseDocument()
		Try
			' Any early Exit Sub or caught exception leaves the node invalid, and Name stays empty
			' if the display name was never read.
			mvarIsValidDocument = False
			If (mvarItemRoot Is Nothing) Then Exit Sub
			If (Not mvarItemRoot.Name = "Hierarchy") Then Exit Sub
			If (mvarItemRoot.ChildNodes.Count <= 0) Then Exit Sub
			
			' Because the loop variable is typed XmlElement, a comment or text node among the
			' children fails the cast, and the Catch ends parsing with the node invalid.
			Dim MyChildItem As XmlElement
			Dim MyItemChild As String
			' here we are going to loop the document looking for the DisplayName CDataSection and the Members and Sets nodes
			For Each MyChildItem In mvarItemRoot.ChildNodes
				
				MyItemChild = MyChildItem.Name
				If (MyItemChild = "DisplayName") Then
					' Get the cdatasection of the DisplayName
					If (MyChildItem.ChildNodes Is Nothing) Then Exit Sub
					If (MyChildItem.ChildNodes.Count <= 0) Then Exit Sub
					' The first child must be a CDATA section, or the cast throws and the node
					' stays invalid. A DisplayName with no children stops parsing at once, even if
					' Members or Sets come later.
					mvarItemName = CType(MyChildItem.ChildNodes(0), XmlCDataSection)
					
				ElseIf (MyItemChild = "Members") Then
					mvarItemMembers = CType(MyChildItem, XmlElement)
				ElseIf (MyItemChild = "Sets") Then
					mvarItemSets = CType(MyChildItem, XmlElement)
				End If
			Next
			
			If (mvarItemName Is Nothing) Then Exit Sub
			
			
			mvarName = mvarItemName.Value
			If (mvarName.Equals(String.Empty)) Then Exit Sub
			
			mvarIsValidDocument = True
		Catch ex As Exception
			
		End Try
	End Sub
	
	Public Property Name() As String
		Get
			Name = mvarName
		End Get
		Set(ByVal value As String)
			' Changes only the in-memory name; the DisplayName CDATA in the document keeps its old
			' text.
			mvarName = value
		End Set
	End Property
	
	Public ReadOnly Property RegisteredMembers() As RegisteredMembers
		Get
			If (mvarRegisteredMembers Is Nothing) Then
				mvarRegisteredMembers = New RegisteredMembers(Me)
			End If
			
			' The collection is filled only while it is empty, so members are parsed once; if no
			' child yields a valid member, each later read scans the Members element again.
			If (mvarRegisteredMembers.Count > 0) Then
				Return mvarRegisteredMembers
			End If
			
			If (mvarItemMembers Is Nothing) Then Return mvarRegisteredMembers
			If (mvarItemMembers.ChildNodes Is Nothing) Then Return mvarRegisteredMembers
			If (mvarItemMembers.ChildNodes.Count <= 0) Then Return mvarRegisteredMembers
			
			For Each MyChildItem As XmlElement In mvarItemMembers.ChildNodes
				If (MyChildItem.Name.Equals("Member")) Then
					Dim MyMember As New RegisteredMember(Me, MyChildItem)
					' Children not named Member, and Member elements that fail their own parsing,
					' are skipped without notice.
					If (MyMember.IsValidDocument) Then
						mvarRegisteredMembers.Add(MyMember)
					End If
				End If
			Next
			Return mvarRegisteredMembers
		End Get
	End Property
	
	Public ReadOnly Property RegisteredSets() As RegisteredSets
		Get
			If (mvarRegisteredSets Is Nothing) Then
				mvarRegisteredSets = New RegisteredSets(Me)
			End If
			
			' Same caching rule as RegisteredMembers: parsed once, but scanned again on every read
			' while no valid Set has been added.
			If (mvarRegisteredSets.Count > 0) Then
				Return mvarRegisteredSets
			End If
			
			If (mvarItemSets Is Nothing) Then Return mvarRegisteredSets
			If (mvarItemSets.ChildNodes Is Nothing) Then Return mvarRegisteredSets
			If (mvarItemSets.ChildNodes.Count <= 0) Then Return mvarRegisteredSets
			
			For Each MyChildItem As XmlElement In mvarItemSets.ChildNodes
				If (MyChildItem.Name.Equals("Set")) Then
					Dim MySet As New RegisteredSet(Me, MyChildItem)
					If (MySet.IsValidDocument) Then
						mvarRegisteredSets.Add(MySet)
					End If
				End If
			Next
			Return mvarRegisteredSets
		End Get
	End Property
	
	
	Public ReadOnly Property IsValidDocument() As Boolean
		Get
			IsValidDocument = mvarIsValidDocument
		End Get
	End Property
	
	
	Public ReadOnly Property RegisteredDimension() As RegisteredDimension
		Get
			RegisteredDimension = mvarRegisteredDimension
		End Get
	End Property
	
	Public ReadOnly Property RegisteredCube() As RegisteredCube
		Get
			RegisteredCube = Me.RegisteredDimension.RegisteredCube
		End Get
	End Property
	
	
	Public ReadOnly Property RegisteredDatabase() As RegisteredDatabase
		Get
			RegisteredDatabase = Me.RegisteredDimension.RegisteredDatabase
		End Get
	End Property
	
	Public ReadOnly Property RegisteredServer() As RegisteredServer
		Get
			RegisteredServer = Me.RegisteredDimension.RegisteredServer
		End Get
	End Property
	
	Public ReadOnly Property Client() As RegisteredClient
		Get
			Client = Me.RegisteredDimension.Client
		End Get
	End Property
	
	Friend ReadOnly Property ItemRoot() As XmlElement
		Get
			ItemRoot = mvarItemRoot
		End Get
	End Property
	
	Friend ReadOnly Property ItemMembers() As XmlElement
		Get
			ItemMembers = mvarItemMembers
		End Get
	End Property
	
	Friend ReadOnly Property ItemSets() As XmlElement
		Get
			ItemSets = mvarItemSets
		End Get
	End Property
End Class
