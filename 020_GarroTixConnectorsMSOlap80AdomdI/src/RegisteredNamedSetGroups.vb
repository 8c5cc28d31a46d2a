' Keeps an ordered list of the named set groups that belong to one cube, with no two groups
' sharing a name regardless of case. Add appends a group only when no group with that name exists,
' and otherwise returns the index of the group already there. Both the duplicate check and the
' lookup by name upper-case the names before comparing them. The cube given to the constructor is
' the only state kept, and the database, server and client accessors read through it.
Option Strict On
Option Explicit On

Friend Class RegisteredNamedSetGroups
	Inherits BaseCollectionObject

	Private mvarRegisteredCube As RegisteredCube

	''' <summary>
	''' The cube reference is only stored and never reassigned, so passing it ByRef leaves the
	''' caller's variable unchanged.
	''' </summary>
	Public Sub New(ByRef MyRegisteredCube As RegisteredCube)
		mvarRegisteredCube = MyRegisteredCube
	End Sub

	Public Function Add(ByVal MyCategory As RegisteredNamedSetGroup) As Integer
		' This duplicate check ignores case, as the lookup by name does, so "Sales" and "SALES"
		' are treated as the same group.
		If Not CheckingExistingItem(MyCategory.Name) Then
			' Inserting at the current count appends the group, so its index is the old count;
			' with two groups already present, the new one lands at index 2.
			Insert(List.Count, MyCategory)
			Return List.Count - 1
		Else
			Return IndexOf(Me.Item(MyCategory.Name))
		End If
	End Function

	Public Sub Insert(ByVal MyIndex As Integer, ByVal MyCategory As RegisteredNamedSetGroup)
		List.Insert(MyIndex, MyCategory)
	End Sub

	Default ReadOnly Property Item(ByVal Index As Integer) As RegisteredNamedSetGroup
		Get
			Return DirectCast(List(Index), RegisteredNamedSetGroup)
		End Get
	End Property

	''' <summary>
	''' Returns the first group whose upper-cased name equals the upper-cased argument, or Nothing
	''' when none matches; the argument itself must not be Nothing.
	''' </summary>
	Default ReadOnly Property Item(ByVal MyNetworkName As String) As RegisteredNamedSetGroup
		Get
			Dim mc As RegisteredNamedSetGroup
			For Each mc In List
				If CType(mc, RegisteredNamedSetGroup).Name.ToUpper.Equals(MyNetworkName.ToUpper) Then
					Return mc
				End If
			Next
			Return Nothing
		End Get
	End Property

	Public Sub Remove(ByVal Category As RegisteredNamedSetGroup)
		List.Remove(Category)
	End Sub

	Public Function Contains(ByVal Category As RegisteredNamedSetGroup) As Boolean
		Return List.Contains(Category)
	End Function

	Private Function CheckingExistingItem(ByVal Key As String) As Boolean
		If Me.Count > 0 Then
			Dim i As Integer
			Dim mc As RegisteredNamedSetGroup
			For i = 0 To Me.Count - 1
				mc = Me(i)
				If mc.Name.ToUpper.Equals(Key.ToUpper) Then
					Return True
				End If
			Next
			Return False
		Else
			Return False
		End If
	End Function

	Public ReadOnly Property RegisteredCube() As RegisteredCube
		Get
			Return mvarRegisteredCube
		End Get
	End Property

	Public ReadOnly Property RegisteredDatabase() As RegisteredDatabase
		Get
			Return mvarRegisteredCube.RegisteredDatabase
		End Get
	End Property

	Public ReadOnly Property RegisteredServer() As RegisteredServer
		Get
			Return mvarRegisteredCube.RegisteredServer
		End Get
	End Property

	Public ReadOnly Property Client() As RegisteredClient
		Get
			Return mvarRegisteredCube.Client
		End Get
	End Property

End Class
