' Keeps the inner queries of one CPInnerQueryGroup in a list. The owning group is fixed at
' construction, and the cube, database, server and client are all reached through that group's
' Cube. Add can refuse a duplicate by an exact, case-sensitive Name match. The string Item lookup
' walks the list in order and returns the first match or Nothing.
Imports Microsoft.AnalysisServices.AdomdClient

Public Class CPInnerQueries
	Inherits List(Of CPInnerQuery)

#Region "Variables"

	Private mvarCPInnerQueryGroup As CPInnerQueryGroup

	Public Sub New(ByRef MyCPInnerQueryGroup As CPInnerQueryGroup)
		mvarCPInnerQueryGroup = MyCPInnerQueryGroup
	End Sub

#End Region

	''' <summary>
	''' When MyCheckUniqueName is set, a name already present leaves the list unchanged. IndexOf
	''' then searches for this exact object, so a different object with the same name gives -1.
	''' Otherwise the item is appended and its index, Count - 1, is returned.
	''' </summary>
	Public Overloads Function Add(ByVal MyCategory As CPInnerQuery, ByVal MyCheckUniqueName As Boolean) As Integer

		If MyCheckUniqueName = True Then
			If CheckingExistingItem(MyCategory) = False Then
				Me.Insert(Me.Count, MyCategory)
				Return Me.Count - 1
			Else
				Return Me.IndexOf(MyCategory)
			End If
		Else
			Me.Insert(Me.Count, MyCategory)
			Return Me.Count - 1
		End If
	End Function

	Public Function CheckingExistingItem(ByVal Key As String) As Boolean

		Dim currentItem As CPInnerQuery

		If Me.Count <= 0 Then
			Return False
		End If

		For i As Integer = 0 To Me.Count - 1
			currentItem = Me.Item(i)
			If currentItem.Name.Equals(Key) = True Then
				Return True
			End If
		Next

		Return False
	End Function

	Private Function CheckingExistingItem(ByVal MyCategory As CPInnerQuery) As Boolean
		Dim currentItem As CPInnerQuery
		If Me.Count <= 0 Then
			Return False
		End If

		For i As Integer = 0 To Me.Count - 1
			currentItem = Me.Item(i)
			If currentItem.Name.Equals(MyCategory.Name) = True Then
				Return True
			End If
		Next

		Return False
	End Function

	''' <summary>
	''' Scans the list in order and returns the first item whose Name equals Mykey, case-sensitive.
	''' An empty list or no match gives Nothing. Item(i) inside the loop takes an Integer, so it
	''' resolves to the list's own indexer, not this overload.
	''' </summary>
	Public Overloads ReadOnly Property Item(ByVal Mykey As String) As CPInnerQuery

		Get
			Dim currentItem As CPInnerQuery

			If Me.Count <= 0 Then
				Return Nothing
			End If

			For i As Integer = 0 To Me.Count - 1
				currentItem = Me.Item(i)
				If currentItem.Name.Equals(Mykey) = True Then
					Return currentItem
				End If
			Next

			Return Nothing
		End Get
	End Property

	Public ReadOnly Property CPInnerQueryGroup() As CPInnerQueryGroup
		Get
			Return mvarCPInnerQueryGroup
		End Get
	End Property

	Public ReadOnly Property Cube() As Cube
		Get
			Return Me.CPInnerQueryGroup.Cube
		End Get
	End Property

	Public ReadOnly Property Database() As Database
		Get
			Return Me.Cube.Database
		End Get
	End Property

	Public ReadOnly Property Server() As Server
		Get
			Return Me.Cube.Server
		End Get
	End Property

	Public ReadOnly Property Client() As Client
		Get
			Return Me.Cube.Client
		End Get
	End Property

End Class
