' Keeps the RegisteredHeirarchy objects of one RegisteredDimension in the List inherited from
' BaseCollectionObject, reachable by position or by name. Add appends only unused names and
' otherwise returns the position of the existing entry, and the cube, database, server and client
' properties all resolve through the owning dimension.
Option Strict On
Option Explicit On 
Imports System
Imports System.Collections.Generic

Friend Class RegisteredHeirarchies
	Inherits BaseCollectionObject
	''' <summary>
	''' Set once at construction; every navigation property below dereferences it.
	''' </summary>
	Private mvarRegisteredDimension As RegisteredDimension
	
	
	Public Sub New(ByRef MyRegisteredDimension As RegisteredDimension)
		MyBase.New()
		mvarRegisteredDimension = MyRegisteredDimension
	End Sub
	
	''' <summary>
	''' Returns the index of the appended item, or, when the name already exists, appends nothing
	''' and returns the index of the first exact match. With "Geography" and "Time" stored, adding
	''' "Time" returns 1, but adding "time" appends at index 2 because this check is case-sensitive.
	''' </summary>
	Public Function Add(ByVal MyCategory As RegisteredHeirarchy) As Integer
		If Not (CheckingExistingItem(MyCategory.Name)) Then
			Me.Insert(Me.List.Count, MyCategory)
			Add = Me.List.Count - 1
		Else
			Add = -1
			For MyPosition As Integer = 0 To Me.Count - 1
				If Me(MyPosition).Name.Equals(MyCategory.Name) Then
					Add = MyPosition
					Exit For
				End If
			Next
		End If
	End Function
	
	Public Overloads Sub Insert(ByVal MyIndex As Integer, ByVal MyCategory As RegisteredHeirarchy)
		Me.List.Insert(MyIndex, MyCategory)
	End Sub
	
	Default Public ReadOnly Property Item(ByVal Index As Integer) As RegisteredHeirarchy
		Get
			Item = CType(Me.List(Index), RegisteredHeirarchy)
		End Get
	End Property
	
	''' <summary>
	''' Unlike Add, this lookup ignores case, so with "Time" at 1 and "time" at 2 the key "TIME"
	''' finds the entry at 1; no match yields Nothing.
	''' </summary>
	Default Public ReadOnly Property Item(ByVal MyNetworkName As String) As RegisteredHeirarchy
		Get
			For Each MyItem As RegisteredHeirarchy In List
				If (MyItem.Name.ToUpper.Equals(MyNetworkName.ToUpper)) Then
					Return MyItem
				End If
			Next
			Item = Nothing
		End Get
	End Property
	
	''' <summary>
	''' Matches by Equals, which RegisteredHeirarchy does not override, so only the same instance is
	''' removed or found, not another object with the same name.
	''' </summary>
	Public Overloads Sub Remove(ByVal Category As RegisteredHeirarchy)
		List.Remove(Category)
	End Sub
	
	Public Function Contains(ByVal Category As RegisteredHeirarchy) As Boolean
		Return List.Contains(Category)
	End Function
	
	Private Function CheckingExistingItem(Key As String) As Boolean
		' Check for a zero count
		If Me.Count <= 0 Then
			Return False
		End If
		Dim LastPosition As Integer = Me.Count - 1
		For MyPosition As Integer = 0 To LastPosition
			Dim MyItem As RegisteredHeirarchy = Me(MyPosition)  ' Use the indexer directly
			
			If MyItem.Name.Equals(Key) Then
				Return True
			End If
		Next
		Return False
	End Function
	
	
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
End Class
