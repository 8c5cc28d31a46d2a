' Owns a named set of inner queries for one cube and keeps them in step with the client's
' RegisteredClient. Create, edit, replace and remove each call RegisteredClient first and change
' the local list or query object only when it returns True. Name checks ignore case and cover this
' group plus every group in Cube.CPInnerQueryGroups, so names are kept unique across the cube.
' Exceptions are swallowed and reported as False or Nothing, and a name clash in create or edit is
' shown to the user in a warning message box.
Imports Microsoft.AnalysisServices.AdomdClient

Public Class CPInnerQueryGroup

#Region "Variables"

	Private mvarCube As Cube
	Private mvarName As String = ""
	Private mvarCPInnerQueries As CPInnerQueries
	''' <summary>
	''' The collection is given this group as its parent, so it resolves Cube, Database, Server and
	''' Client through this group.
	''' </summary>
	Public Sub New(ByRef MyCube As Cube)
		mvarCube = MyCube
		mvarCPInnerQueries = New CPInnerQueries(Me)
	End Sub

	Public ReadOnly Property CPInnerQueries() As CPInnerQueries
		Get
			Return mvarCPInnerQueries
		End Get
	End Property

	Public ReadOnly Property Cube() As Cube
		Get
			Return mvarCube
		End Get
	End Property

	Public Property Name() As String
		Get
			Return mvarName
		End Get
		Set(ByVal value As String)
			mvarName = value
		End Set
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

#End Region

	''' <summary>
	''' Unregisters from RegisteredClient before touching the list. If no client is registered or
	''' unregistering fails, the query stays in the list and False is returned. Remove drops the
	''' first element equal to MyItem; the Count guard only skips the call on an empty list.
	''' </summary>
	Public Function RemoveInnerQuery(ByRef MyItem As CPInnerQuery) As Boolean
		Try
			If Me.Client Is Nothing Then Return False
			If Me.Client.RegisteredClient Is Nothing Then Return False
			If Me.Client.RegisteredClient.UnRegisteredInnerQuery(MyItem) = True Then

				If Me.CPInnerQueries.Count > 0 Then Me.CPInnerQueries.Remove(MyItem)

				Return True
			Else
				Return False
			End If
		Catch ex As Exception
		End Try

		Return False
	End Function

#Region "CubePlayer"
	''' <summary>
	''' Requires the query's current name and command and the new name and expression to be
	''' non-empty. The clash check runs only when the name changes ignoring case, so renaming
	''' "Sales" to "SALES" skips it. The search covers this group first and then every group of the
	''' cube.
	''' </summary>
	Public Function EditInnerQuery(ByRef MyNamedSet As CPInnerQuery, ByVal MyNewName As String, _
	   ByVal MyNewExpresssion As String) As Boolean


		Try
			If Me.Client Is Nothing Then Return False
			If MyNamedSet.Name Is Nothing Then Return False
			If MyNamedSet.Name.Equals(String.Empty) = True Then Return False
			If MyNamedSet.MdxCommand Is Nothing Then Return False
			If MyNamedSet.MdxCommand.Equals(String.Empty) = True Then Return False
			If MyNewName Is Nothing Then Return False
			If MyNewName.Equals(String.Empty) = True Then Return False
			If MyNewExpresssion Is Nothing Then Return False
			If MyNewExpresssion.Equals(String.Empty) = True Then Return False

			If MyNamedSet.Name.ToUpper.Equals(MyNewName.ToUpper) = False Then
				' An exception during the clash search is caught here, and the method then
				' continues to RegisteredClient.EditInnerQuery as if no clash had been found.
				Try
					If Me.CPInnerQueries.Count > 0 Then
						For Each Item As CPInnerQuery In Me.CPInnerQueries
							If Item.Name.ToUpper.Equals(MyNewName.ToUpper) = True Then
								System.Windows.Forms.MessageBox.Show( _
								 "Inner Query by this name already exists.", "CubePlayer", _
								 Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Warning)
								Return False
							End If
						Next
					End If

					Dim OneCPInnerQueryGroup As CPInnerQueryGroup = Nothing
					If Not (Me.Cube.CPInnerQueryGroups Is Nothing) AndAlso (Me.Cube.CPInnerQueryGroups.Count > 0) Then
						For Each OneCPInnerQueryGroup In Me.Cube.CPInnerQueryGroups
							If OneCPInnerQueryGroup Is Nothing OrElse _
									OneCPInnerQueryGroup.CPInnerQueries.Count <= 0 Then Continue For

							If OneCPInnerQueryGroup.CPInnerQueries.Count > 0 Then
								For Each Item As CPInnerQuery In OneCPInnerQueryGroup.CPInnerQueries
									If Item.Name.ToUpper.Equals(MyNewName.ToUpper) = True Then
										System.Windows.Forms.MessageBox.Show( _
										 "Inner Query by this name already defined in the cube.", "CubePlayer", _
										 Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Warning)
										Return False
									End If
								Next
							End If

						Next OneCPInnerQueryGroup
					End If

				Catch ex As Exception
				End Try
			End If 'objects names are different - first time

			' The object's command and name are updated only after RegisteredClient accepts the
			' edit. The same object is changed in place, so every list holding it sees the new
			' values.
			If Me.Client.RegisteredClient.EditInnerQuery(MyNamedSet, MyNewName, MyNewExpresssion) = True Then
				MyNamedSet.MdxCommand = MyNewExpresssion
				MyNamedSet.Name = MyNewName
				Return True
			Else
				Return False
			End If
		Catch ex As Exception
		End Try
		Return False
	End Function

	''' <summary>
	''' Finds an existing query by name, ignoring case, and updates it in place instead of creating
	''' one. Returns the edited object, or Nothing when input is empty, no match exists or
	''' RegisteredClient refuses.
	''' </summary>
	Public Function ReplaceInnerQuery(ByVal MyNewName As String, _
	   ByVal MyNewExpresssion As String) As CPInnerQuery

		Dim FindSet As Boolean = False
		Dim EditNamedSet As CPInnerQuery = Nothing

		Try
			If Me.Client Is Nothing Then Return Nothing
			If MyNewName Is Nothing Then Return Nothing
			If MyNewName.Equals(String.Empty) = True Then Return Nothing
			If MyNewExpresssion Is Nothing Then Return Nothing
			If MyNewExpresssion.Equals(String.Empty) = True Then Return Nothing

			' The loops never exit early, so the last match wins. A match from the cube-wide loop
			' below replaces one found in this group.
			If Me.CPInnerQueries.Count > 0 Then
				For Each Item As CPInnerQuery In Me.CPInnerQueries
					If Item.Name.ToUpper.Equals(MyNewName.ToUpper) = True Then
						EditNamedSet = Item
						FindSet = True
					End If
				Next
			End If

			Dim OneCPInnerQueryGroup As CPInnerQueryGroup = Nothing
			If Not (Me.Cube.CPInnerQueryGroups Is Nothing) AndAlso (Me.Cube.CPInnerQueryGroups.Count > 0) Then
				For Each OneCPInnerQueryGroup In Me.Cube.CPInnerQueryGroups
					If OneCPInnerQueryGroup Is Nothing OrElse _
							OneCPInnerQueryGroup.CPInnerQueries.Count <= 0 Then Continue For

					If OneCPInnerQueryGroup.CPInnerQueries.Count > 0 Then
						For Each Item As CPInnerQuery In OneCPInnerQueryGroup.CPInnerQueries
							If Item.Name.ToUpper.Equals(MyNewName.ToUpper) = True Then
								EditNamedSet = Item
								FindSet = True
							End If
						Next
					End If

				Next OneCPInnerQueryGroup
			End If

			' AndAlso short-circuits, so EditInnerQuery is never called with Nothing when no match
			' was found.
			If FindSet = True AndAlso _
			  Me.Client.RegisteredClient.EditInnerQuery(EditNamedSet, MyNewName, MyNewExpresssion) = True Then
				EditNamedSet.MdxCommand = MyNewExpresssion
				EditNamedSet.Name = MyNewName

				Return EditNamedSet
			Else
				Return Nothing
			End If
		Catch ex As Exception
		End Try
		Return Nothing
	End Function

	''' <summary>
	''' Returns True when any query in this group or in any group of the cube has the name, ignoring
	''' case. Each search has its own Try, so a failure in the first search still lets the cube-wide
	''' search run.
	''' </summary>
	Public Function IsInnerQueryPresent(ByVal MyName As String) As Boolean

		Try
			If Me.CPInnerQueries.Count > 0 Then
				For Each Item As CPInnerQuery In Me.CPInnerQueries
					If Item.Name.ToUpper.Equals(MyName.ToUpper) = True Then
						Return True
					End If
				Next

			End If
		Catch ex As Exception
		End Try

		Try

			Dim OneCPInnerQueryGroup As CPInnerQueryGroup = Nothing
			If Not (Me.Cube.CPInnerQueryGroups Is Nothing) AndAlso (Me.Cube.CPInnerQueryGroups.Count > 0) Then
				For Each OneCPInnerQueryGroup In Me.Cube.CPInnerQueryGroups
					If OneCPInnerQueryGroup Is Nothing OrElse _
							OneCPInnerQueryGroup.CPInnerQueries.Count <= 0 Then Continue For

					If OneCPInnerQueryGroup.CPInnerQueries.Count > 0 Then
						For Each Item As CPInnerQuery In OneCPInnerQueryGroup.CPInnerQueries
							If Item.Name.ToUpper.Equals(MyName.ToUpper) = True Then
								Return True
							End If
						Next
					End If

				Next OneCPInnerQueryGroup
			End If

		Catch ex As Exception
		End Try


		Return False
	End Function

	''' <summary>
	''' Rejects an empty name or command. Warns and refuses when the name already exists in this
	''' group or anywhere in the cube. Registers with RegisteredClient and appends the object to
	''' this group's list only when registration succeeds.
	''' </summary>
	Public Function CreateInnerQuery(ByVal MyNamedSet As CPInnerQuery) As Boolean
		Dim FinalResult As String = ""

		Try
			If Me.Client Is Nothing Then Return False
			If MyNamedSet.Name Is Nothing Then Return False
			If MyNamedSet.Name.Equals(String.Empty) = True Then Return False
			If MyNamedSet.MdxCommand Is Nothing Then Return False
			If MyNamedSet.MdxCommand.Equals(String.Empty) = True Then Return False

			If Me.CPInnerQueries.Count > 0 Then
				For Each Item As CPInnerQuery In Me.CPInnerQueries
					If Item.Name.ToUpper.Equals(MyNamedSet.Name.ToUpper) = True Then
						System.Windows.Forms.MessageBox.Show( _
						 "Inner Query by this name already exists.", "CubePlayer", _
						 Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Warning)
						Return False
					End If
				Next
			End If

			Try


				Dim OneCPInnerQueryGroup As CPInnerQueryGroup = Nothing
				If Not (Me.Cube.CPInnerQueryGroups Is Nothing) AndAlso (Me.Cube.CPInnerQueryGroups.Count > 0) Then
					For Each OneCPInnerQueryGroup In Me.Cube.CPInnerQueryGroups
						If OneCPInnerQueryGroup Is Nothing OrElse _
								OneCPInnerQueryGroup.CPInnerQueries.Count <= 0 Then Continue For

						If OneCPInnerQueryGroup.CPInnerQueries.Count > 0 Then
							For Each Item As CPInnerQuery In OneCPInnerQueryGroup.CPInnerQueries
								If Item.Name.ToUpper.Equals(MyNamedSet.Name.ToUpper) = True Then
									System.Windows.Forms.MessageBox.Show( _
									 "Inner Query by this name already defined in the cube.", "CubePlayer", _
									 Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Warning)
									Return False
								End If
							Next
						End If

					Next OneCPInnerQueryGroup
				End If

			Catch ex As Exception
			End Try

			If Me.Client.RegisteredClient.RegisteredInnerQuery(MyNamedSet) = True Then
				' This one-argument call is the plain list Add, not the checked overload. The
				' query keeps whatever group it was constructed with.
				Me.CPInnerQueries.Add(MyNamedSet)
				Return True
			Else
				Return False
			End If
		Catch ex As Exception
		End Try

		Return False
	End Function
#End Region

End Class
