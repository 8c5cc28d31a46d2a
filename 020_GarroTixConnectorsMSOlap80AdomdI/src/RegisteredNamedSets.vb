' Keeps an ordered list of the named sets that belong to one named set group. Add appends a set
' unless one already has exactly the same name, and in that case returns the existing set's index.
' The lookup by name, however, ignores case. The group given to the constructor is the only state
' kept, and the cube, database, server and client accessors all read through it.
Option Strict On
Option Explicit On

Friend Class RegisteredNamedSets
	Inherits BaseCollectionObject

	Private mvarRegisteredNamedSetGroup As RegisteredNamedSetGroup

	Public Sub New(ByRef MyRegisteredNamedSetGroup As RegisteredNamedSetGroup)
		mvarRegisteredNamedSetGroup = MyRegisteredNamedSetGroup
	End Sub

	Public Function Add(ByVal MyCategory As RegisteredNamedSet) As Integer
		If Not CheckingExistingItem(MyCategory.Name) Then
			Insert(List.Count, MyCategory)
			Return List.Count - 1
		Else
			' The existing entry is found again through the case-insensitive lookup, so this can
			' return the index of an earlier set whose name differs only in case.
			Return IndexOf(Me.Item(MyCategory.Name))
		End If
	End Function

	Public Sub Insert(ByVal MyIndex As Integer, ByVal MyCategory As RegisteredNamedSet)
		List.Insert(MyIndex, MyCategory)
	End Sub

	Default ReadOnly Property Item(ByVal Index As Integer) As RegisteredNamedSet
		Get
			Return DirectCast(List(Index), RegisteredNamedSet)
		End Get
	End Property

	Default ReadOnly Property Item(ByVal MyNetworkName As String) As RegisteredNamedSet
		Get
			Dim mc As RegisteredNamedSet
			For Each mc In List
				If CType(mc, RegisteredNamedSet).Name.ToUpper.Equals(MyNetworkName.ToUpper) Then
					Return mc
				End If
			Next
			Return Nothing
		End Get
	End Property

	Public Sub Remove(ByVal Category As RegisteredNamedSet)
		List.Remove(Category)
	End Sub

	Public Function Contains(ByVal Category As RegisteredNamedSet) As Boolean
		Return List.Contains(Category)
	End Function

	''' <summary>
	''' Unlike the lookup by name, this check compares names exactly. Adding "SALES" when "Sales"
	''' already exists therefore appends a second entry instead of returning index 0.
	''' </summary>
	Private Function CheckingExistingItem(ByVal Key As String) As Boolean
		If Me.Count > 0 Then
			Dim i As Integer
			Dim mc As RegisteredNamedSet
			For i = 0 To Me.Count - 1
				mc = Me(i)
				If mc.Name.Equals(Key) Then
					Return True
				End If
			Next
			Return False
		Else
			Return False
		End If
	End Function

	Public ReadOnly Property RegisteredNamedSetGroup() As RegisteredNamedSetGroup
		Get
			Return mvarRegisteredNamedSetGroup
		End Get
	End Property

	Public ReadOnly Property RegisteredCube() As RegisteredCube
		Get
			Return mvarRegisteredNamedSetGroup.RegisteredCube
		End Get
	End Property

	Public ReadOnly Property RegisteredDatabase() As RegisteredDatabase
		Get
			Return mvarRegisteredNamedSetGroup.RegisteredDatabase
		End Get
	End Property

	Public ReadOnly Property RegisteredServer() As RegisteredServer
		Get
			Return mvarRegisteredNamedSetGroup.RegisteredServer
		End Get
	End Property

	Public ReadOnly Property Client() As RegisteredClient
		Get
			Return mvarRegisteredNamedSetGroup.Client
		End Get
	End Property

End Class
