' Turns one axis of an ADOMD cell set into a tree of hierarchies, levels and members that a table
' grid can lay out, and then builds MDX strings from that tree. PrepareTableGridInfo must run
' first: it fills the shared hierarchy collection, adds member properties to the caller's
' collection, finds the measures level and sets the OK flag. The fixed row and column count
' functions size the header area from that collection. The MDX functions gather the stored members
' per hierarchy and hand them to MdxBuilderRoutines. QueryTableParserHeirarchies is the ordered
' collection, looked up by hierarchy unique name, that holds this state.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Strings
Imports AdomdClient = Microsoft.AnalysisServices.AdomdClient

Public Class QueryTableParser
	Implements IDisposable

#Region "Special Table Meta Data"
	Private mvarTableDisplayMode As DisplayModeEnum
	Private mvarSelectedCube As Cube
	Private mvarCellSetAxis As AdomdClient.Axis
	''' <summary>
	''' Replaced by a new collection on each PrepareTableGridInfo run that passes the early checks;
	''' hierarchies appear in the order their member slots occur in the first axis position.
	''' </summary>
	Private mvarHierarchies As QueryTableParserHeirarchies
	Private mvarParserOK As Boolean
	Private mvarColumnHierarchies As QueryTableParserHeirarchies
	Private mvarRowHierarchies As QueryTableParserHeirarchies
	Private mvarFixedRowCount As Integer
	Private mvarFixedColumnCount As Integer
	Private mvarRowCount As Integer
	Private mvarColumnCount As Integer
	''' <summary>
	''' Set to the last parsed level whose caption or unique name matches one of the two tokens
	''' below; stays Nothing when no level matches.
	''' </summary>
	Private mvarMeasureLevel As QueryTableParserLevel
	Private Const TOKEN_MEASURES_LEVEL_CAPTION As String = "MeasuresLevel"
	Private Const TOKEN_MEASURES_LEVEL_UNIQUE_NAME As String = "[Measures].[MeasuresLevel]"
	''' <summary>
	''' May be Nothing; when set, its connection is used to extract full names for fully balanced
	''' hierarchies.
	''' </summary>
	Private mvarCPAsynQuery As CPAsynQuery

#End Region
	''' <summary>
	''' Only stores the references; no parsing happens until PrepareTableGridInfo is called.
	''' </summary>
	Public Sub New( _
	   ByRef MyCPAsynQuery As CPAsynQuery, _
	   ByRef MySelectedCube As Cube, _
	   ByRef MyCellSetAxis As AdomdClient.Axis _
	   )

		mvarSelectedCube = MySelectedCube
		mvarCellSetAxis = MyCellSetAxis
		mvarParserOK = False
		mvarMeasureLevel = Nothing
		mvarCPAsynQuery = MyCPAsynQuery
	End Sub
	''' <summary>
	''' Each member slot in a position is one hierarchy on the axis, so the outer loop walks the
	''' slots of position 0 and the inner loop walks that slot down every position. A member already
	''' seen is added again by reference from the hierarchy's dictionary. ParserMembers therefore
	''' holds one entry per position, and the dictionary holds one per unique name. Any exception
	''' leaves ParserOK False and keeps whatever was built so far in Hierarchies.
	''' </summary>
	Public Sub PrepareTableGridInfo( _
		ByRef MyCPTableMemberProperties As CPTableMemberProperties, _
		Optional ByVal MyTableAxisIndex As TableAxisIndexEnum = TableAxisIndexEnum.AxisIndexUndefined _
		)
		Try
			' Reset first so that any early Return below reports failure.
			mvarParserOK = False
			' An early Return here leaves Hierarchies as it was after any earlier run.
			If mvarCellSetAxis Is Nothing Then Return
			If mvarCellSetAxis.Set.Hierarchies.Count <= 0 Then Return
			If mvarCellSetAxis.Positions.Count <= 0 Then Return
			mvarHierarchies = New QueryTableParserHeirarchies
			Dim vFirstAxisPositionRecord As AdomdClient.Position = Nothing
			Dim vAxisMember As AdomdClient.Member = Nothing
			Dim vLevel As Level = Nothing
			Dim vPrevLevel As Level = Nothing
			Dim vMeasuresParserLevel As QueryTableParserLevel = Nothing
			Dim vParserLevel As QueryTableParserLevel = Nothing
			Dim vParserHierarchy As QueryTableParserHeirarchy = Nothing
			Dim vParserMember As QueryTableParserMember = Nothing
			Dim vNumPosition As Integer = mvarCellSetAxis.Positions.Count
			Dim vHeirarchyUniqueName As String = ""
			Dim vDefaultMember As String = ""
			Dim vAllMember As String = ""
			Dim vIndex1 As Integer
			Dim vIndex2 As Integer
			' Position 0 fixes the slot layout; every other position is read with the same slot
			' index.
			For vIndex1 = 0 To mvarCellSetAxis.Positions(0).Members.Count - 1
				vLevel = mvarSelectedCube.LevelFromUniqueName(mvarCellSetAxis.Positions(0).Members(vIndex1).LevelName)
				vParserHierarchy = mvarHierarchies(vLevel.Heirarchy.UniqueName)
				' A hierarchy already created by an earlier slot is reused; only a new one updates
				' the captured name and the default and all members.
				If vParserHierarchy Is Nothing Then
					vParserHierarchy = New QueryTableParserHeirarchy(vLevel.Heirarchy)
					Dim vIndex As Integer = mvarHierarchies.Add(vParserHierarchy)
					If Not vParserHierarchy Is Nothing Then
						vHeirarchyUniqueName = vParserHierarchy.HiearchyUniqueName
						vDefaultMember = vLevel.Heirarchy.DefaultMember
						vAllMember = vLevel.Heirarchy.AllMember
					Else
						Continue For
					End If
				End If
				vLevel = Nothing
				For Each vFirstAxisPositionRecord In mvarCellSetAxis.Positions
					vAxisMember = vFirstAxisPositionRecord.Members(vIndex1)
					vParserMember = Nothing
					' Repeated unique names across positions share one parser member object rather
					' than creating a new one.
					If vParserHierarchy.ParserMembers_Colelction.ContainsKey(vAxisMember.UniqueName) Then
						Dim vIndex As Integer = vParserHierarchy.ParserMembers.Add(vParserHierarchy.ParserMembers_Colelction.Item(vAxisMember.UniqueName))
					Else
						vLevel = mvarSelectedCube.LevelFromUniqueName(vAxisMember.LevelName)
						' Looks for an existing parser level of this hierarchy before creating
						' one.
						vParserLevel = vParserHierarchy.TableLevels(vHeirarchyUniqueName, vLevel.UniqueName)
						If vParserLevel Is Nothing Then
							vParserLevel = New QueryTableParserLevel(vLevel)
							Dim vIndex As Integer = vParserHierarchy.TableLevels.Add(vParserLevel)
						End If
						' For a level of depth N, climbs up to N parent levels and adds each one
						' that is missing, so ancestor levels exist even when the axis shows only
						' deeper members. Example: a depth-2 member with no parent levels yet adds
						' the depth-1 and depth-0 levels. If the depth-1 level already exists, the
						' climb stops there.
						If Not vParserLevel Is Nothing AndAlso vParserLevel.LevelDepth > 0 Then
							For vIndex2 = 0 To vParserLevel.LevelDepth - 1
								vPrevLevel = vLevel.PreviousLevel
								vMeasuresParserLevel = vParserHierarchy.TableLevels(vParserHierarchy.HiearchyUniqueName, vPrevLevel.UniqueName)
								If vMeasuresParserLevel Is Nothing Then
									vMeasuresParserLevel = New QueryTableParserLevel(vPrevLevel)
									Dim vIndex As Integer = vParserHierarchy.TableLevels.Add(vMeasuresParserLevel)
								Else
									vLevel = vPrevLevel.Heirarchy.Levels(0)
									Exit For
								End If
								vLevel = vPrevLevel
							Next vIndex2
						End If
						If Not vParserLevel Is Nothing Then
							' The member is tied to the parser level's own Level, not to vLevel,
							' which the climb above may have moved.
							vParserMember = New QueryTableParserMember(vAxisMember, vParserLevel.Level)
							vParserMember.Caption = vAxisMember.Caption
							' Records which table axis the member came from; it defaults to
							' AxisIndexUndefined.
							vParserMember.TableAxisIndex = MyTableAxisIndex
							' Measure members keep the unique name as their full name; other
							' hierarchies overwrite it just below.
							vParserMember.FullName = vAxisMember.UniqueName
							If Not vParserLevel.Level.Heirarchy.IsMeasureHierarchy Then
								' Fully balanced hierarchies read the full name from the ADOMD
								' member, using the query's connection when one was given. Other
								' structures build it from the caption and the unique name.
								If vParserLevel.Level.Heirarchy.HierarchyStructure = HierarchyStructureEnum.FullyBalanced Then
									'User MSOlap 2005 Member Properties FullName
									If Not mvarCPAsynQuery Is Nothing Then
										vParserMember.FullName = vParserLevel.Level.ExtractFullNameFromAdomdMember(vAxisMember, mvarCPAsynQuery.Connection)
									Else
										vParserMember.FullName = vParserLevel.Level.ExtractFullNameFromAdomdMember(vAxisMember)
									End If
								Else
									'Constract FullName
									vParserMember.FullName = vParserLevel.Level.ExtractRaggedFullName(vAxisMember.Caption, vAxisMember.UniqueName)
								End If
							End If
						End If
						If Not vParserMember Is Nothing Then
							' Properties are captured only for members seen for the first time,
							' outside the measures level, that have at least one property. Each
							' unique name therefore adds at most one entry to the caller's
							' collection.
							If Not vAxisMember.MemberProperties Is Nothing AndAlso _
								vAxisMember.MemberProperties.Count > 0 AndAlso _
									Not vParserMember.Level.IsMeasureLevel Then
								Dim vCPTableMemberProperty As New CPTableMemberProperty(vAxisMember, vParserLevel.Level)
								vCPTableMemberProperty.ExtractMemberProperty()
								MyCPTableMemberProperties.Add(vCPTableMemberProperty)
							End If
							' Marks members created here directly from axis positions.
							vParserMember.IsTrueMember = True
							Dim vIndex As Integer = vParserHierarchy.ParserMembers.Add(vParserMember)
							vParserHierarchy.ParserMembers_Colelction.Add(vParserMember.UniqueName, vParserMember)
						End If
					End If
				Next
			Next vIndex1
			' Second pass: with all members collected, each hierarchy orders its levels, and each
			' level then picks its members from the hierarchy's full member list.
			If mvarHierarchies Is Nothing Then Return
			If mvarHierarchies.Count <= 0 Then Return
			Dim vChildParserHierarchy As QueryTableParserHeirarchy = Nothing
			For Each vChildParserHierarchy In mvarHierarchies
				vChildParserHierarchy.ArrangeLevels()
				If vChildParserHierarchy.TableLevels.Count > 0 Then
					For Each vParserLevel In vChildParserHierarchy.TableLevels
						vParserLevel.ArrangeMembers(vChildParserHierarchy.HiearchyUniqueName, vChildParserHierarchy.ParserMembers, vChildParserHierarchy.DoWeHaveLevel0)
						' Either token identifies the measures level; if several levels match, the
						' last one visited wins.
						If vParserLevel.LevelCaption = TOKEN_MEASURES_LEVEL_CAPTION OrElse _
						vParserLevel.UniqueName = TOKEN_MEASURES_LEVEL_UNIQUE_NAME Then
							mvarMeasureLevel = vParserLevel
						End If
					Next
				End If
			Next vChildParserHierarchy
			mvarParserOK = True
		Catch ex As Exception
			mvarParserOK = False
		End Try
	End Sub
	''' <summary>
	''' Preview modes reserve one header row per hierarchy, and Rendering adds one row per parsed
	''' level on top of that. Example: two hierarchies with 3 and 1 levels give 2 in Preview and
	''' 2+3+1 = 6 in Rendering. Any other mode gives 0.
	''' </summary>
	Public Function GetFixedRowCount( _
		ByVal MyTableDisplayMode As DisplayModeEnum _
		) As Integer
		Dim vFixedRowCount As Integer = 0
		If MyTableDisplayMode = DisplayModeEnum.Undefined Then Return 0
		If mvarHierarchies Is Nothing Then Return 0
		If mvarHierarchies.Count <= 0 Then Return 0
		With Me
			Select Case MyTableDisplayMode
				Case DisplayModeEnum.Preview, DisplayModeEnum.PreviewAll
					vFixedRowCount = vFixedRowCount + mvarHierarchies.Count
				Case DisplayModeEnum.Rendering
					vFixedRowCount = vFixedRowCount + mvarHierarchies.Count
					Dim vChildHierarchy As QueryTableParserHeirarchy = Nothing
					For Each vChildHierarchy In mvarHierarchies
						vFixedRowCount = vFixedRowCount + vChildHierarchy.TableLevels.Count
					Next
			End Select
		End With
		Return vFixedRowCount
	End Function

	''' <summary>
	''' Unlike the row count, Rendering counts levels only, without the per-hierarchy entry, so the
	''' same 3 and 1 levels give 4.
	''' </summary>
	Public Function GetFixedColumnCount( _
		ByVal MyTableDisplayMode As DisplayModeEnum _
		) As Integer
		Dim vFixedColumnCount As Integer = 0
		If MyTableDisplayMode = DisplayModeEnum.Undefined Then Return 0
		If mvarHierarchies Is Nothing Then Return 0
		If mvarHierarchies.Count <= 0 Then Return 0
		With Me
			Select Case MyTableDisplayMode
				Case DisplayModeEnum.Preview, DisplayModeEnum.PreviewAll
					vFixedColumnCount = vFixedColumnCount + mvarHierarchies.Count
				Case DisplayModeEnum.Rendering
					Dim vChildHierarchy As QueryTableParserHeirarchy = Nothing
					For Each vChildHierarchy In mvarHierarchies
						vFixedColumnCount = vFixedColumnCount + vChildHierarchy.TableLevels.Count
					Next
			End Select
		End With

		Return vFixedColumnCount
	End Function
	''' <summary>
	''' Adds one per hierarchy, plus its levels, plus the member property count of its first stored
	''' member for non-measure hierarchies. That count is also written back to the hierarchy's
	''' MemberPropertiesCount. Example: one hierarchy with 2 levels and 3 properties gives 1+2+3 =
	''' 6.
	''' </summary>
	Public Function GetFixedRowCount() As Integer
		Dim vFixedRowCount As Integer = 0
		If mvarHierarchies Is Nothing Then Return 0
		If mvarHierarchies.Count <= 0 Then Return 0
		vFixedRowCount = vFixedRowCount + mvarHierarchies.Count
		Dim vChildHierarchy As QueryTableParserHeirarchy = Nothing
		For Each vChildHierarchy In mvarHierarchies
			vFixedRowCount = vFixedRowCount + vChildHierarchy.TableLevels.Count
			' A hierarchy without members or property data throws inside this block; its level
			' count is already added, and the loop moves on.
			Try
				If Not vChildHierarchy.Heirarchy Is Nothing Then
					' Compared case-insensitively here, while the column variant below compares
					' case-sensitively.
					If Not vChildHierarchy.Heirarchy.UniqueName.ToLower.StartsWith("[measures]") Then
						vChildHierarchy.Heirarchy.MemberPropertiesCount = vChildHierarchy.ParserMembers(0).Member.MemberProperties.Count
						vFixedRowCount = vFixedRowCount + vChildHierarchy.Heirarchy.MemberPropertiesCount
					End If
				End If
			Catch ex As Exception
			End Try
		Next
		Return vFixedRowCount
	End Function
	''' <summary>
	''' Same as the parameterless row count without the one-per-hierarchy term: levels plus
	''' first-member property count for non-measure hierarchies.
	''' </summary>
	Public Function GetFixedColumnCount() As Integer
		Dim vFixedColumnCount As Integer = 0
		If mvarHierarchies Is Nothing Then Return 0
		If mvarHierarchies.Count <= 0 Then Return 0
		Dim vChildHierarchy As QueryTableParserHeirarchy = Nothing
		For Each vChildHierarchy In mvarHierarchies
			vFixedColumnCount = vFixedColumnCount + vChildHierarchy.TableLevels.Count
			Try
				If Not vChildHierarchy.Heirarchy Is Nothing Then
					If Not vChildHierarchy.Heirarchy.UniqueName.StartsWith("[Measures]") Then
						vChildHierarchy.Heirarchy.MemberPropertiesCount = vChildHierarchy.ParserMembers(0).Member.MemberProperties.Count
						vFixedColumnCount = vFixedColumnCount + vChildHierarchy.Heirarchy.MemberPropertiesCount
					End If
				End If
			Catch ex As Exception
			End Try
		Next
		Return vFixedColumnCount
	End Function
	Public Function GetColumnMeasureName() As String
		Return String.Empty
	End Function
	Public Function GetRowMeasureName() As String
		Return String.Empty
	End Function
	Public ReadOnly Property CPAsynQuery() As CPAsynQuery
		Get
			Return mvarCPAsynQuery
		End Get
	End Property
	Public ReadOnly Property Hierarchies() As QueryTableParserHeirarchies
		Get
			Return mvarHierarchies
		End Get
	End Property
	Public ReadOnly Property ParserOK() As Boolean
		Get
			Return mvarParserOK
		End Get
	End Property
	''' <summary>
	''' Filled by PrepareTableGridInfo; callers may replace it.
	''' </summary>
	Public Property TableMeasureLevel() As QueryTableParserLevel
		Get
			Return mvarMeasureLevel
		End Get
		Set(ByVal value As QueryTableParserLevel)
			mvarMeasureLevel = value
		End Set
	End Property

	Public ReadOnly Property ColumnHierarchies() As QueryTableParserHeirarchies
		Get
			Return mvarColumnHierarchies
		End Get
	End Property
	Public ReadOnly Property RowHierarchies() As QueryTableParserHeirarchies
		Get
			Return mvarRowHierarchies
		End Get
	End Property

	Private disposedValue As Boolean = False        ' To detect redundant calls

	' IDisposable
	Protected Overridable Sub Dispose(ByVal disposing As Boolean)
		If Not Me.disposedValue Then
			If disposing Then
				If Not mvarHierarchies Is Nothing Then
					mvarHierarchies.Clear()
					mvarHierarchies = Nothing
				End If
				If Not mvarSelectedCube Is Nothing Then
					mvarSelectedCube = Nothing
				End If
				If Not mvarCellSetAxis Is Nothing Then
					mvarCellSetAxis = Nothing
				End If
			End If
		End If
		Me.disposedValue = True
	End Sub

#Region " IDisposable Support "
	' This code added by Visual Basic to correctly implement the disposable pattern.
	Public Sub Dispose() Implements IDisposable.Dispose
		' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
		Dispose(True)
		GC.SuppressFinalize(Me)
	End Sub
#End Region

	''' <summary>
	''' Collects every stored member of the first hierarchy whose name matches the given member's
	''' hierarchy, with repeats per position included, passing MyCheckUnique on each Add. The
	''' collection then builds the command. No matching hierarchy with members gives an empty
	''' string.
	''' </summary>
	Public Function GetDimensionMembersMDX( _
	  ByRef MyTableCellMember As QueryTableParserMember, _
	  Optional ByVal MyCheckUnique As Boolean = True _
	  ) As String 'ADOMD Command
		Dim vDimensionAllMembers As New QueryTableParserMembers
		GetDimensionMembersMDX = ""
		If Me.Hierarchies Is Nothing Then Return GetDimensionMembersMDX
		If Me.Hierarchies.Count <= 0 Then Return GetDimensionMembersMDX
		Dim vParserHierarchy As QueryTableParserHeirarchy
		Dim vParserMember As QueryTableParserMember
		For Each vParserHierarchy In Me.Hierarchies
			If vParserHierarchy.HiearchyUniqueName.Equals(MyTableCellMember.HierarchyUniqueName) Then
				If Not vParserHierarchy.ParserMembers Is Nothing AndAlso _
					vParserHierarchy.ParserMembers.Count > 0 Then
					For Each vParserMember In vParserHierarchy.ParserMembers
						vDimensionAllMembers.Add(vParserMember, MyCheckUnique)
					Next
					Exit For
				End If
			End If
		Next
		If vDimensionAllMembers.Count > 0 Then GetDimensionMembersMDX = vDimensionAllMembers.GetHeirarchyCommand(True)
		Return GetDimensionMembersMDX
	End Function

	''' <summary>
	''' Builds one member collection per hierarchy, in hierarchy order, skipping hierarchies without
	''' members. The whole list goes to BuildMdx together with the target member and level.
	''' </summary>
	Public Function GetDescendantMdxCommand( _
		ByRef MyParserMember As QueryTableParserMember, _
		ByRef MyLevel As Level _
		) As String
		Dim vMemberCollections As New List(Of QueryTableParserMembers)
		Dim vParserHierarchy As QueryTableParserHeirarchy = Nothing
		Dim vParserMember As QueryTableParserMember = Nothing
		Dim vTempParserMembers As QueryTableParserMembers = Nothing
		GetDescendantMdxCommand = String.Empty
		If Me.Hierarchies Is Nothing Then Return ""
		If Me.Hierarchies.Count <= 0 Then Return ""
		For Each vParserHierarchy In Me.Hierarchies
			vTempParserMembers = New QueryTableParserMembers
			If Not vParserHierarchy.ParserMembers Is Nothing AndAlso _
			vParserHierarchy.ParserMembers.Count > 0 Then
				For Each vParserMember In vParserHierarchy.ParserMembers
					vTempParserMembers.Add(vParserMember, True)
				Next
			End If

			If vTempParserMembers.Count > 0 Then
				vMemberCollections.Add(vTempParserMembers)
			End If
		Next
		If vMemberCollections.Count > 0 Then
			GetDescendantMdxCommand = MdxBuilderRoutines.BuildMdx(vMemberCollections, MyParserMember, MyLevel)
		End If
		Return GetDescendantMdxCommand
	End Function
	''' <summary>
	''' Works like GetDescendantMdxCommand, except that within the target member's own hierarchy
	''' only entries with the target's unique name are kept.
	''' </summary>
	Public Function GetDescendantSetMdxCommand( _
	  ByRef MyParserMember As QueryTableParserMember, _
	  ByRef MyLevel As Level _
	  ) As String
		Dim vMemberCollections As New List(Of QueryTableParserMembers)
		Dim vParserHierarchy As QueryTableParserHeirarchy = Nothing
		Dim vParserMember As QueryTableParserMember = Nothing
		Dim vTempParserMembers As QueryTableParserMembers = Nothing
		GetDescendantSetMdxCommand = String.Empty
		If Me.Hierarchies Is Nothing Then Return ""
		If Me.Hierarchies.Count <= 0 Then Return ""
		Dim vConditionToAdd As Boolean
		For Each vParserHierarchy In Me.Hierarchies
			vTempParserMembers = New QueryTableParserMembers
			If Not vParserHierarchy.ParserMembers Is Nothing AndAlso _
			vParserHierarchy.ParserMembers.Count > 0 Then
				For Each vParserMember In vParserHierarchy.ParserMembers
					' True for members of other hierarchies, which are always kept.
					vConditionToAdd = True = Not vParserMember.HierarchyUniqueName.Equals(MyParserMember.HierarchyUniqueName)
					If vConditionToAdd Then
						vTempParserMembers.Add(vParserMember, True)
					Else
						' In this branch the flag is False, and AndAlso binds tighter than Xor, so
						' the result reduces to whether the unique names match.
						vConditionToAdd = vConditionToAdd Xor vParserMember.UniqueName.Equals(MyParserMember.UniqueName) AndAlso vParserMember.HierarchyUniqueName.Equals(MyParserMember.HierarchyUniqueName)
						If vConditionToAdd Then
							vTempParserMembers.Add(vParserMember, True)
						End If
					End If
				Next
			End If
			If vTempParserMembers.Count > 0 Then
				vMemberCollections.Add(vTempParserMembers)
			End If
		Next
		If vMemberCollections.Count > 0 Then
			GetDescendantSetMdxCommand = MdxBuilderRoutines.BuildMdx(vMemberCollections, MyParserMember, MyLevel)
		End If
		Return GetDescendantSetMdxCommand
	End Function

	''' <summary>
	''' For each requested name in order, adds a clone of the matching hierarchy's members, so the
	''' name order sets the order of collections and a name listed twice appears twice. Names with
	''' no match add nothing, and BuildMdx is still called if the list stays empty.
	''' </summary>
	Public Function GetDimensionFullMdx( _
	  ByRef MyHierarchies As CPStrings _
	  ) As String
		If MyHierarchies Is Nothing Then Return String.Empty
		If MyHierarchies.Count <= 0 Then Return String.Empty
		If Me.Hierarchies Is Nothing Then Return String.Empty
		If Me.Hierarchies.Count <= 0 Then Return String.Empty
		Dim vParserMembers As QueryTableParserMembers
		Dim vMemberCollections As New List(Of QueryTableParserMembers)
		Dim vParserHierarchy As QueryTableParserHeirarchy
		Dim vIndex As Integer
		For vIndex = 0 To MyHierarchies.Count - 1
			For Each vParserHierarchy In Me.Hierarchies
				vParserMembers = New QueryTableParserMembers
				If vParserHierarchy.HiearchyUniqueName.Equals(MyHierarchies(vIndex)) AndAlso _
							Not vParserHierarchy.ParserMembers Is Nothing Then
					vParserMembers = vParserHierarchy.ParserMembers.Clone(True)
				End If
				If vParserMembers.Count > 0 Then
					vMemberCollections.Add(vParserMembers)
				End If
			Next
		Next vIndex
		Return MdxBuilderRoutines.BuildMdx(vMemberCollections)
	End Function

End Class

#Region " Special TableGrid Member Colelction and its Item "
''' <summary>
''' List-backed collection with linear lookups by hierarchy unique name, compared with
''' case-sensitive String.Equals.
''' </summary>
Public Class QueryTableParserHeirarchies
	Inherits CollectionBase
	Public Function Add( _
	 ByVal MyCategory As QueryTableParserHeirarchy _
	 ) As Integer
		' A second item with an existing name is not stored. The return value is then the index of
		' the stored one.
		If Not CheckingExistingItem(MyCategory.HiearchyUniqueName) Then
			' Appends at the end, so the new item's index is Count - 1.
			Insert(List.Count, MyCategory)
			Return List.Count - 1
		Else
			Return IndexOf(Item(MyCategory.HiearchyUniqueName))
		End If
	End Function
	Public Sub Insert( _
	  ByVal MyIndex As Integer, _
	  ByVal MyCategory As QueryTableParserHeirarchy _
	  )
		List.Insert(MyIndex, MyCategory)
	End Sub

	Default Public ReadOnly Property Item( _
	  ByVal Index As Integer _
	  ) As QueryTableParserHeirarchy
		Get
			Return CType(List.Item(Index), QueryTableParserHeirarchy)
		End Get
	End Property
	''' <summary>
	''' Returns the first item whose name matches, or Nothing, whereas the integer indexer throws
	''' for an index out of range.
	''' </summary>
	Default Public ReadOnly Property Item( _
	ByVal Mykey As String _
	  ) As QueryTableParserHeirarchy
		Get
			If Count <= 0 Then Return Nothing
			Dim vIndex As Integer
			For vIndex = 0 To Count - 1
				Dim vCurrentItem As QueryTableParserHeirarchy = Me.Item(vIndex)
				If vCurrentItem.HiearchyUniqueName.Equals(Mykey) Then
					Return vCurrentItem
				End If
			Next
			Return Nothing
		End Get
	End Property

	Public Sub Remove( _
	  ByVal Category As QueryTableParserHeirarchy _
	  )
		List.Remove(Category)
	End Sub
	Public Function Contains( _
	  ByVal Category As QueryTableParserHeirarchy _
	  ) As Boolean
		Return List.Contains(Category)
	End Function
	Public Function IndexOf( _
	  ByVal Category As QueryTableParserHeirarchy _
	 ) As Integer
		Return List.IndexOf(Category)
	End Function
	''' <summary>
	''' Runs the same scan as the string indexer but only reports whether a match exists.
	''' </summary>
	Private Function CheckingExistingItem( _
	  ByVal Key As String _
	  ) As Boolean
		If Count <= 0 Then Return False
		Dim vIndex As Integer
		For vIndex = 0 To Count - 1
			Dim vCurrentItem As QueryTableParserHeirarchy = Me.Item(vIndex)
			If vCurrentItem.HiearchyUniqueName.Equals(Key) Then
				Return True
			End If
		Next
		Return False
	End Function

End Class
#End Region
