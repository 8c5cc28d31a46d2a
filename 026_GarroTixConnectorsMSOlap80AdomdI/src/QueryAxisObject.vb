' Models the axis clauses of an MDX query and builds MDX drill expressions from them.
' QueryAxisObjects.Add(String) creates a QueryAxisObject, numbers it with the collection's current
' count and assigns its clause, whose setter normalizes the text and records any DIMENSION
' PROPERTIES tail. NoDimensionPropertiesString then yields the bare axis set, without a leading
' NON EMPTY or the properties tail, and caches that tail for DimensionPropertiesString. Every
' Get...String builder splices that bare set into Extract, Filter, Descendants, Generate, TopCount
' or BottomCount text, returning fragments whose tokens are each followed by a "|" character.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdClient


''' <summary>
''' One axis of an MDX query: its normalized clause text, the parsed DIMENSION PROPERTIES list, and
''' builders that rewrite the axis set for drill-up and drill-down.
''' </summary>
Public Class QueryAxisObject
	Inherits BaseObject

	''' <summary>
	''' Assigned by QueryAxisObjects.Add(String) from the collection count at the moment of adding,
	''' so the first axis gets 0, the second 1, and so on.
	''' </summary>
	Private mvarAxisNumber As Integer

	''' <summary>
	''' Normalized clause text; changed only through the AxisClause setter, which also reparses the
	''' properties.
	''' </summary>
	Private mvarAxisClause As String			'Read... Index
	''' <summary>
	''' Trimmed text that follows the DIMENSION PROPERTIES token, or "" while no clause has been
	''' set.
	''' </summary>
	Private mvarAxisDimensionPropertiesClause As String			'Read...
	''' <summary>
	''' True only when ParseMemberProperties found the DIMENSION PROPERTIES token in the current
	''' clause; DimensionProperties returns an empty collection while it is False.
	''' </summary>
	Private mvarAxisWithProperties As Boolean
	Private mvarAxisWithMeasures As Boolean

	''' <summary>
	''' Cache of the clause tail from the DIMENSION PROPERTIES token onward, rebuilt on every read
	''' of NoDimensionPropertiesString and read back by DimensionPropertiesString.
	''' </summary>
	Private mvarDimensionPropertiesString As String

	''' <summary>
	''' Friend, so instances are created inside this assembly, normally through
	''' QueryAxisObjects.Add; the string fields start as "" so comparisons and Trim calls work
	''' before any clause is assigned.
	''' </summary>
	Friend Sub New()
		mvarAxisDimensionPropertiesClause = ""
		mvarAxisClause = ""
		mvarDimensionPropertiesString = ""
	End Sub

	#Region " ObjectType Property "
	Public Overrides ReadOnly Property ObjectType() As ObjectTypeEnum
		Get
			Return ObjectTypeEnum.AxisObject
		End Get
	End Property
	#End Region

	#Region " ModuleName Property "

	Public Overrides ReadOnly Property ModuleName() As String
		Get
			Return Me.GetType.Name
		End Get
	End Property
	#End Region

	#Region " AxisClause Property "

	''' <summary>
	''' Assigning a clause normalizes its text and then reparses it, so AxisWithProperties and
	''' AxisDimensionPropertiesClause always describe the most recently assigned clause.
	''' </summary>
	Public Property AxisClause() As String
		Get
			Return (Me.mvarAxisClause)
		End Get
		Set(ByVal Value As String)

			Me.mvarAxisClause = Value
			Me.mvarAxisClause = Me.mvarAxisClause.Trim()
			Me.mvarAxisClause = CommonRoutines.StripLeadingTokens(Me.mvarAxisClause, vbCrLf)
			Me.mvarAxisClause = CommonRoutines.StripLeadingTokens(Me.mvarAxisClause, vbCr)
			Me.mvarAxisClause = CommonRoutines.StripLeadingTokens(Me.mvarAxisClause, vbLf)
			Me.mvarAxisClause = CommonRoutines.StripLeadingTokens(Me.mvarAxisClause, vbCr)
			Me.mvarAxisClause = CommonRoutines.StripLeadingTokens(Me.mvarAxisClause, vbTab)
			Me.mvarAxisClause = Me.mvarAxisClause.Trim()

			ParseMemberProperties()

		End Set
	End Property

	#End Region

	#Region " AxisDimensionPropertiesClause Property "

	''' <summary>
	''' Example: a clause ending in "DIMENSION PROPERTIES [Time].[Key], [Time].[Name]" gives
	''' "[Time].[Key], [Time].[Name]".
	''' </summary>
	Public ReadOnly Property AxisDimensionPropertiesClause() As String
		Get
			Return (Me.mvarAxisDimensionPropertiesClause)
		End Get
	End Property
	#End Region


	#Region " AxisNumber Property "

	''' <summary>
	''' Plain stored value; nothing in this class derives it or checks it against the axis position
	''' in the query.
	''' </summary>
	Public Property AxisNumber() As Integer
		Get
			Return mvarAxisNumber
		End Get
		Set(ByVal Value As Integer)
			mvarAxisNumber = Value
		End Set
	End Property

	#End Region

	#Region " AxisWithMeasures Property "
	Public Property AxisWithMeasures() As Boolean
		Get
			Return (Me.mvarAxisWithMeasures)
		End Get
		Set(ByVal Value As Boolean)
			Me.mvarAxisWithMeasures = Value
		End Set
	End Property

	#End Region

	#Region " AxisWithProperties Property "

	''' <summary>
	''' Read-only from outside; only ParseMemberProperties changes it.
	''' </summary>
	Public ReadOnly Property AxisWithProperties() As Boolean
		Get
			Return (Me.mvarAxisWithProperties)
		End Get
	End Property

	#End Region

	#Region " DimensionProperties Property "

	''' <summary>
	''' Builds a new collection on each read by splitting the properties tail on commas and trimming
	''' each piece, e.g. "[Time].[Key], [Time].[Name]" yields two entries; with no properties the
	''' collection is empty rather than Nothing.
	''' </summary>
	Public ReadOnly Property DimensionProperties() As GarroTix.Strings.CPStrings
		Get
			Dim myI As Integer
			Dim mvarSplit() As String
			Dim aReturn As New GarroTix.Strings.CPStrings

			If Me.mvarAxisWithProperties = False Then Return aReturn
			If mvarAxisDimensionPropertiesClause = "" Then Return aReturn
			mvarSplit = mvarAxisDimensionPropertiesClause.Split(","c)
			If mvarSplit Is Nothing Then Return aReturn
			If mvarSplit.Length <= 0 Then Return aReturn
			For myI = mvarSplit.GetLowerBound(0) To mvarSplit.GetUpperBound(0) Step 1
				' Pieces are tested before trimming, so only truly empty pieces (as from ",,") are
				' skipped.
				If mvarSplit(myI) <> "" Then
					aReturn.Add(mvarSplit(myI).Trim)
				End If
			Next
			Return aReturn
		End Get
	End Property
	#End Region

	#Region " DimensionPropertiesString Property "

	''' <summary>
	''' Returns the tail cached by the last read of NoDimensionPropertiesString, so read that
	''' property first or this one returns "" or stale text.
	''' </summary>
	Default Public ReadOnly Property DimensionPropertiesString(ByVal MyRemoveToken As Boolean) As String
		Get
			If mvarDimensionPropertiesString <> "" Then
				' The removal rewrites the cached field itself, so later reads with MyRemoveToken
				' False also get the stripped text until NoDimensionPropertiesString rebuilds the
				' cache.
				If MyRemoveToken = True Then
					mvarDimensionPropertiesString = Replace(mvarDimensionPropertiesString, "DIMENSION PROPERTIES", "")
				End If
			End If
			Return mvarDimensionPropertiesString
		End Get
	End Property
	#End Region

	#Region " NoDimensionPropertiesString Property "
	''' <summary>
	''' Returns the axis set with a leading NON EMPTY and any DIMENSION PROPERTIES tail removed, and
	''' as a side effect refills the cache used by DimensionPropertiesString; every builder below
	''' goes through this property, so each call reparses AxisClause.
	''' </summary>
	Public ReadOnly Property NoDimensionPropertiesString() As String
		Get
			Dim myPosition As Integer
			Dim myReturn As String
			myReturn = ""
			mvarDimensionPropertiesString = ""

			' Case-insensitive search; a position of 0 means the clause has no properties tail.
			myPosition = InStr(1, AxisClause, "DIMENSION PROPERTIES", CompareMethod.Text)
			If myPosition > 0 Then
				' has dimension properties clause
				mvarDimensionPropertiesString = Mid(AxisClause, myPosition)
			Else
				mvarDimensionPropertiesString = ""
			End If

			If mvarDimensionPropertiesString = "" Then
				' With no properties tail, only a leading NON EMPTY (any case) is removed; a
				' clause without it is returned unchanged and not passed through
				' OptimizeMdxCommand.
				If UCase(Left(Trim(AxisClause), Len("NON EMPTY"))) = "NON EMPTY" Then
					'STRIP NON EMPTY
					myReturn = Trim(Mid(AxisClause, Len("NON EMPTY") + 1))
				Else
					myReturn = AxisClause
				End If
			Else
				If UCase(Left(Trim(AxisClause), Len("NON EMPTY"))) = "NON EMPTY" Then
					'STRIP NON EMPTY
					myReturn = Trim(Mid(AxisClause, Len("NON EMPTY") + 1))
					' The position is searched again because stripping NON EMPTY shifted the text.
					' Example: "NON EMPTY {[Time].Members} DIMENSION PROPERTIES [Time].[Key]"
					' becomes "{[Time].Members} DIMENSION PROPERTIES [Time].[Key]", the token is
					' at 18, the cache gets the text from 18 on, and Left(…, 17) leaves
					' "{[Time].Members} ".
					myPosition = InStr(1, myReturn, "DIMENSION PROPERTIES", CompareMethod.Text)
					mvarDimensionPropertiesString = Mid(myReturn, myPosition)
					myReturn = CommonRoutines.OptimizeMdxCommand(Left(myReturn, myPosition - 1))
				Else
					' No NON EMPTY prefix, so the original clause is cut at the token and only the
					' part before it is passed to OptimizeMdxCommand.
					myReturn = AxisClause
					myPosition = InStr(1, myReturn, "DIMENSION PROPERTIES", CompareMethod.Text)
					mvarDimensionPropertiesString = Mid(myReturn, myPosition)
					myReturn = CommonRoutines.OptimizeMdxCommand(Left(myReturn, myPosition - 1))
				End If
			End If

			Return myReturn
		End Get
	End Property

	#End Region

	#Region " ParseMemberProperties Function "
	''' <summary>
	''' Called from the AxisClause setter; it resets AxisWithProperties and, when the token is
	''' found, stores the trimmed text after it.
	''' </summary>
	Private Sub ParseMemberProperties()
		Dim aPosition As Integer

		'   initialize
		Me.mvarAxisWithProperties = False
		' The search runs on an upper-cased copy, and the position it returns is used to cut the
		' original-case clause, so property names keep their case.
		aPosition = CommonRoutines.FindMDXTokenPosition(Me.mvarAxisClause.ToUpper, "DIMENSION PROPERTIES", 1, True, True)
		If aPosition > 0 Then
			' has dimension properties clause
			Me.mvarAxisDimensionPropertiesClause = Trim(Mid(Me.mvarAxisClause, aPosition + Len("DIMENSION PROPERTIES")))
			Me.mvarAxisWithProperties = True
		Else
			aPosition = CommonRoutines.FindMDXTokenPosition(Me.mvarAxisClause.ToUpper, "DIMENSION PROPERTIES", 1, True, True)
			If aPosition > 0 Then
				Me.mvarAxisDimensionPropertiesClause = Trim(Mid(Me.mvarAxisClause, aPosition + Len("DIMENSION PROPERTIES")))
				Me.mvarAxisWithProperties = True
			Else
				' no properties member
			End If
		End If
	End Sub
	#End Region

	#Region " GetExtractString Function "
	''' <summary>
	''' Example: axis set "{[A].Members}" and hierarchy "[Time]" give
	''' "Extract|(|{[A].Members}|,|[Time]|)|".
	''' </summary>
	Public Function GetExtractString(ByVal MyHeirarchy As String) As String
		Dim myReturn As String = ""

		myReturn &= "Extract" & "|"
		myReturn &= "(" & "|"
		myReturn &= NoDimensionPropertiesString & "|"
		myReturn &= "," & "|"
		myReturn &= MyHeirarchy & "|"
		myReturn &= ")" & "|"

		Return myReturn
	End Function
	#End Region

	#Region " GetDrillUpMemberString Function "
	''' <summary>
	''' Builds a drill-up: axis members whose parent is the drilled member's parent are filtered out
	''' and that parent is added, and Hierarchize puts the result in hierarchy order.
	''' </summary>
	Public Function GetDrillUpMemberString(ByVal MyHeirarchy As String, ByVal MyUniqueName As String, Optional ByVal HierarchyCount As Integer = 2) As String
		Dim aReturn As String = ""

		' Below 2 the axis set is used directly, wrapped in braces if needed; from 2 up (the
		' default) it is first reduced to the given hierarchy with Extract.
		If HierarchyCount < 2 Then
			' SINGLE-HIERARCHY DIMENSION
			aReturn &= "Hierarchize" & "|"
			aReturn &= "(" & "|"
			aReturn &= "{" & "|"
			aReturn &= "Filter" & "|"
			aReturn &= "(" & "|"
			aReturn &= MDXprovjeriSetZagrade()
			aReturn &= "," & "|"
			' Keeps every member that is not a sibling of MyUniqueName, so the siblings collapse
			' into the parent added after the comma.
			aReturn &= "NOT " & MyHeirarchy & ".CurrentMember.Parent IS " & MyUniqueName & ".Parent" & "|"
			aReturn &= ")" & "|"
			aReturn &= "," & "|"
			aReturn &= MyUniqueName & ".Parent" & "|"
			aReturn &= "}" & "|"
			aReturn &= ")" & "|"
		Else
			'MULTI-HIERARCHY DIMENSION
			aReturn &= "Hierarchize" & "|"
			aReturn &= "(" & "|"
			aReturn &= "{" & "|"
			aReturn &= "Filter" & "|"
			aReturn &= "(" & "|"
			aReturn &= "Extract" & "|"
			aReturn &= "(" & "|"
			aReturn &= NoDimensionPropertiesString & "|"
			aReturn &= "," & "|"
			aReturn &= MyHeirarchy & "|"
			aReturn &= ")" & "|"
			aReturn &= "," & "|"
			aReturn &= "NOT " & MyHeirarchy & ".CurrentMember.Parent IS " & MyUniqueName & ".Parent" & "|"
			aReturn &= ")" & "|"
			aReturn &= "," & "|"
			aReturn &= MyUniqueName & ".Parent" & "|"
			aReturn &= "}" & "|"
			aReturn &= ")" & "|"
		End If

		Return aReturn
	End Function
	#End Region

	#Region " GetDescendantMemberString Function "
	''' <summary>
	''' Builds a drill-down on one member: the axis set, without that member unless
	''' preserveAncestors is True, is united with the member's descendants at MyLevel and put in
	''' hierarchy order.
	''' </summary>
	Public Function GetDescendantMemberString(ByVal MyHeirarchy As String, ByVal MyLevel As String, ByVal MyUniqueName As String, Optional ByVal HierarchyCount As Integer = 2, Optional ByVal preserveAncestors As Boolean = False, Optional ByVal isItHierarchicalDrill As Boolean = False) As String
		Dim myReturn As String = ""
		Dim aSelf As String = "SELF"
		' The flag text becomes the third argument of Descendants, so a hierarchical drill also
		' returns the levels between the member and MyLevel.
		If isItHierarchicalDrill = True Then aSelf = " SELF_AND_BEFORE"

		Dim myStringA As String = ""
		myStringA &= "Extract" & "|"
		myStringA &= "(" & "|"
		myStringA &= NoDimensionPropertiesString & "|"
		myStringA &= "," & "|"
		myStringA &= MyHeirarchy & "|"
		myStringA &= ")" & "|"

		Dim myStringB As String = ""
		myStringB &= "Hierarchize" & "|"
		myStringB &= "(" & "|"
		myStringB &= "{" & "|"
		myStringB &= myStringA
		myStringB &= "," & "|"

		Dim myStringC As String = ""
		myStringC &= "Hierarchize" & "|"
		myStringC &= "(" & "|"
		myStringC &= "{" & "|"
		myStringC &= MDXprovjeriSetZagrade()
		myStringC &= "," & "|"

		Dim myStringD As String = ""
		myStringD &= "}" & "|"
		myStringD &= ")" & "|"

		' At 2 or more hierarchies the axis is reduced to MyHeirarchy with Extract; below 2 the
		' braced axis set is used as is.
		If HierarchyCount >= 2 Then
			myReturn &= "Hierarchize" & "|"
			myReturn &= "(" & "|"
			myReturn &= "{" & "|"
			' Without preserveAncestors the drilled member is filtered out, so only its
			' descendants appear in its place.
			If preserveAncestors = False Then
				myReturn &= "Filter" & "|"
				myReturn &= "(" & "|"
			End If
			myReturn &= myStringA
			If preserveAncestors = False Then
				myReturn &= "," & "|"
				myReturn &= "NOT " & MyHeirarchy & ".CurrentMember IS  " & MyUniqueName & "|"
				myReturn &= ")" & "|"
			End If
			myReturn &= "," & "|"
			' Example: member "[Time].[2020]", level "[Time].[Month]" and flags off give
			' "Descendants|([Time].[2020],[Time].[Month],SELF)|".
			myReturn &= "Descendants" & "|" & "(" & MyUniqueName & "," & MyLevel & "," & aSelf & ")" & "|"
			myReturn &= "}" & "|"
			myReturn &= ")" & "|"
		Else
			myReturn &= "Hierarchize" & "|"
			myReturn &= "(" & "|"
			myReturn &= "{" & "|"
			If preserveAncestors = False Then
				myReturn &= "Filter" & "|"
				myReturn &= "(" & "|"
			End If
			myReturn &= MDXprovjeriSetZagrade()
			If preserveAncestors = False Then
				myReturn &= "," & "|"
				myReturn &= "NOT " & MyHeirarchy & ".CurrentMember IS  " & MyUniqueName & "|"
				myReturn &= ")" & "|"
			End If
			myReturn &= "," & "|"
			myReturn &= "Descendants" & "|" & "(" & MyUniqueName & "," & MyLevel & "," & aSelf & ")" & "|"
			myReturn &= "}" & "|"
			myReturn &= ")" & "|"
		End If

		Return myReturn
	End Function
	#End Region

	''' <summary>
	''' Returns the bare axis set as a braced fragment: text that already starts with "{" and ends
	''' with "}" is passed through, anything else is wrapped, e.g. "[Time].Members" becomes
	''' "{|[Time].Members|}|".
	''' </summary>
	Private Function MDXprovjeriSetZagrade() As String
		Dim myReturn As String = ""

		If NoDimensionPropertiesString.Trim.StartsWith("{") AndAlso NoDimensionPropertiesString.Trim.EndsWith("}") Then
			myReturn = NoDimensionPropertiesString & "|"
		Else
			myReturn &= "{" & "|"
			myReturn &= NoDimensionPropertiesString & "|"
			myReturn &= "}" & "|"
		End If
		Return myReturn
	End Function

	#Region " GetDescendantSetString Function "

	''' <summary>
	''' Drills down from the drilled member itself rather than from the whole axis: the set is first
	''' filtered to the tuples whose MyHeirarchy member is MyUniqueName, and Descendants is taken of
	''' that filtered set.
	''' </summary>
	Public Function GetDescendantSetString(ByVal MyHeirarchy As String, ByVal MyLevel As String, ByVal MyUniqueName As String, Optional ByVal HierarchyCount As Integer = 2, Optional ByVal preserveAncestors As Boolean = False, Optional ByVal isItHierarchicalDrill As Boolean = False) As String
		Dim myReturn As String = ""

		Dim aSelf As String = "SELF"
		If isItHierarchicalDrill = True Then aSelf = " SELF_AND_BEFORE"

		' Extract of the bare axis set on MyHeirarchy, filtered to the single member MyUniqueName.
		Dim myStringA As String = ""
		myStringA &= "Filter" & "|"
		myStringA &= "(" & "|"
		myStringA &= "Extract" & "|"
		myStringA &= "(" & "|"
		myStringA &= NoDimensionPropertiesString & "|"
		myStringA &= "," & "|"
		myStringA &= MyHeirarchy & "|"
		myStringA &= ")" & "|"
		myStringA &= "," & "|"
		myStringA &= MyHeirarchy & ".CurrentMember IS  " & MyUniqueName & "|"
		myStringA &= ")" & "|"

		Dim myStringB As String = ""
		myStringB &= "Hierarchize" & "|"
		myStringB &= "(" & "|"
		myStringB &= "{" & "|"
		myStringB &= myStringA
		myStringB &= "," & "|"

		Dim myStringC As String = ""
		myStringC &= "Hierarchize" & "|"
		myStringC &= "(" & "|"
		myStringC &= "{" & "|"
		myStringC &= "Filter" & "|"
		myStringC &= "(" & "|"
		myStringC &= MDXprovjeriSetZagrade()
		myStringC &= "," & "|"
		myStringC &= MyHeirarchy & ".CurrentMember IS  " & MyUniqueName & "|"
		myStringC &= ")" & "|"
		myStringC &= "," & "|"

		Dim myStringD As String = ""
		myStringD &= "}" & "|"
		myStringD &= ")" & "|"

		' With preserveAncestors the filtered member is kept and the descendants are appended
		' after it inside Hierarchize, closed by the "}|)|" suffix; without it only the braced
		' descendants are returned.
		If HierarchyCount >= 2 Then
			If preserveAncestors = True Then
				myReturn &= myStringB
			End If
			myReturn &= "{" & "|"
			myReturn &= "Descendants" & "|" & "(" & "|"
			myReturn &= myStringA
			' The level and depth flag are joined with plain commas, so ",[Time].[Month],SELF)"
			' ends up in a single token.
			myReturn &= "," & MyLevel & "," & aSelf & ")" & "|"
			myReturn &= "}" & "|"
			If preserveAncestors = True Then
				myReturn &= myStringD
			End If

		Else
			' Below 2 hierarchies the same shape is built from the braced axis set instead of an
			' Extract.
			If preserveAncestors = True Then
				myReturn &= myStringC
			End If
			myReturn &= "{" & "|"
			myReturn &= "Descendants" & "|" & "(" & "|"
			myReturn &= "Filter" & "|"
			myReturn &= "(" & "|"
			myReturn &= MDXprovjeriSetZagrade()
			myReturn &= "," & "|"
			myReturn &= MyHeirarchy & ".CurrentMember IS  " & MyUniqueName & "|"
			myReturn &= ")" & "|"
			myReturn &= "," & MyLevel & "," & aSelf & ")" & "|"
			myReturn &= "}" & "|"
			If preserveAncestors = True Then
				myReturn &= myStringD
			End If
		End If

		Return myReturn
	End Function

	#End Region

	#Region " GetDescendantLevelString Function "
	''' <summary>
	''' Replaces each axis member with its descendants at MyLevel: Generate walks the set and runs
	''' Descendants on MyHeirarchy.CurrentMember for every member.
	''' </summary>
	Public Function GetDescendantLevelString(ByVal MyHeirarchy As String, ByVal MyLevel As String, ByVal MyUniqueName As String, Optional ByVal HierarchyCount As Integer = 2, Optional ByVal preserveAncestors As Boolean = False, Optional ByVal isHierarchicalDrill As Boolean = False) As String
		Dim myReturn As String = ""

		Dim aSelf As String = "SELF"
		If isHierarchicalDrill = True Then aSelf = " SELF_AND_BEFORE"

		Dim myStringA As String = ""
		myStringA &= "Extract" & "|"
		myStringA &= "(" & "|"
		myStringA &= NoDimensionPropertiesString & "|"
		myStringA &= "," & "|"
		myStringA &= MyHeirarchy & "|"
		myStringA &= ")" & "|"

		Dim myStringB As String = ""
		myStringB &= "Hierarchize" & "|"
		myStringB &= "(" & "|"
		myStringB &= "{" & "|"
		myStringB &= myStringA
		myStringB &= "," & "|"

		Dim myStringC As String = ""
		myStringC &= "Hierarchize" & "|"
		myStringC &= "(" & "|"
		myStringC &= "{" & "|"
		myStringC &= MDXprovjeriSetZagrade()
		myStringC &= "," & "|"

		Dim myStringD As String = ""
		myStringD &= "}" & "|"
		myStringD &= ")" & "|"

		' From 2 hierarchies up the Generate source is the braced Extract on MyHeirarchy; below 2
		' it is the braced axis set.
		If HierarchyCount >= 2 Then
			' With preserveAncestors the original set is placed before the Generate inside a
			' Hierarchize, so the original members stay next to their descendants.
			If preserveAncestors = True Then
				myReturn &= myStringB
			End If
			myReturn &= "Generate" & "|"
			myReturn &= "(" & "|"
			myReturn &= "{" & "|"
			myReturn &= myStringA
			myReturn &= "}" & "|"
			myReturn &= "," & "|"
			myReturn &= "Descendants" & "|" & "("
			myReturn &= MyHeirarchy & ".CurrentMember" & "," & MyLevel & "," & aSelf & ")" & "|"
			myReturn &= ")" & "|"
			If preserveAncestors = True Then
				myReturn &= myStringD
			End If

		Else
			If preserveAncestors = True Then
				myReturn &= myStringC
			End If
			myReturn &= "Generate" & "|"
			myReturn &= "(" & "|"
			myReturn &= MDXprovjeriSetZagrade()
			myReturn &= "," & "|"
			myReturn &= "Descendants" & "|" & "("
			myReturn &= MyHeirarchy & ".CurrentMember" & "," & MyLevel & "," & aSelf & ")" & "|"
			myReturn &= ")" & "|"
			If preserveAncestors = True Then
				myReturn &= myStringD
			End If
		End If

		Return myReturn
	End Function
	#End Region

	#Region " GetDescendantLevelExtendedString Function "
	''' <summary>
	''' Generate over the axis set reduced to MyHeirarchy, expanding each member down to MyLevel.
	''' </summary>
	Public Function GetDescendantLevelExtendedString(ByVal MyHeirarchy As String, ByVal MyLevel As String, ByVal MyUniqueName As String, Optional ByVal HierarchyCount As Integer = 2, Optional ByVal preserveAncestors As Boolean = False) As String
		Dim myReturn As String = ""
		Dim aSelf As String = "SELF"
		If preserveAncestors = True Then
			aSelf = "SELF_AND_BEFORE"
		End If

		myReturn &= "Generate" & "|"
		myReturn &= "(" & "|"
		myReturn &= "{" & "|"
		myReturn &= "Extract" & "|"
		myReturn &= "(" & "|"
		myReturn &= NoDimensionPropertiesString & "|"
		myReturn &= "," & "|"
		myReturn &= MyHeirarchy & "|"
		myReturn &= ")" & "|"
		myReturn &= "}" & "|"
		myReturn &= "," & "|"

		' The text written here always uses SELF_AND_BEFORE, so each member is returned with every
		' level from itself down to MyLevel, whatever preserveAncestors is.
		myReturn &= "Descendants" & "|" & "(" & MyHeirarchy & ".CurrentMember," & MyLevel & ",SELF_AND_BEFORE )" & "|"
		myReturn &= ")" & "|"

		Return myReturn
	End Function
	#End Region

	#Region " GetDescendantLevelBestString Function "
	''' <summary>
	''' For each member of the axis set, reduced to MyHeirarchy, keeps only the MyHowmuch
	''' descendants at MyLevel that rank highest by MyCriteria.
	''' </summary>
	Public Function GetDescendantLevelBestString(ByVal MyHeirarchy As String, ByVal MyLevel As String, ByVal MyHowmuch As Integer, ByVal MyCriteria As String, Optional ByVal HierarchyCount As Integer = 2, Optional ByVal preserveAncestors As Boolean = False) As String
		Dim myReturn As String = ""
		Dim aSelf As String = "SELF"
		If preserveAncestors = True Then
			aSelf = "SELF_AND_BEFORE"
		End If

		myReturn &= "Generate" & "|"
		myReturn &= "(" & "|"
		myReturn &= "{" & "|"
		myReturn &= "Extract" & "|"
		myReturn &= "(" & "|"
		myReturn &= NoDimensionPropertiesString & "|"
		myReturn &= "," & "|"
		myReturn &= MyHeirarchy & "|"
		myReturn &= ")" & "|"
		myReturn &= "}" & "|"
		myReturn &= "," & "|"

		' Example: MyHowmuch 5 and criteria "[Measures].[Sales]" give
		' "TopCount|(|Descendants|(…)|,|5|,|[Measures].[Sales]|)|".
		myReturn &= "TopCount" & "|" & "(" & "|"
		myReturn &= "Descendants" & "|" & "(" & MyHeirarchy & ".CurrentMember," & MyLevel & "," & aSelf & ")" & "|"
		myReturn &= "," & "|"
		myReturn &= MyHowmuch.ToString & "|"
		myReturn &= "," & "|"
		myReturn &= MyCriteria & "|"
		myReturn &= ")" & "|"
		myReturn &= ")" & "|"

		Return myReturn
	End Function
	#End Region

	#Region " GetDescendantLevelWorstString Function "
	''' <summary>
	''' Same Generate shape as GetDescendantLevelBestString, but BottomCount keeps the MyHowmuch
	''' lowest-ranked descendants per member.
	''' </summary>
	Public Function GetDescendantLevelWorstString(ByVal MyHeirarchy As String, ByVal MyLevel As String, ByVal MyHowmuch As Integer, ByVal MyCriteria As String, Optional ByVal HierarchyCount As Integer = 2, Optional ByVal preserveAncestors As Boolean = False) As String
		Dim myReturn As String = ""
		Dim aSelf As String = "SELF"
		If preserveAncestors = True Then
			aSelf = "SELF_AND_BEFORE"
		End If

		myReturn &= "Generate" & "|"
		myReturn &= "(" & "|"
		myReturn &= "{" & "|"
		myReturn &= "Extract" & "|"
		myReturn &= "(" & "|"
		myReturn &= NoDimensionPropertiesString & "|"
		myReturn &= "," & "|"
		myReturn &= MyHeirarchy & "|"
		myReturn &= ")" & "|"
		myReturn &= "}" & "|"
		myReturn &= "," & "|"

		myReturn &= "BottomCount" & "|" & "(" & "|"
		myReturn &= "Descendants" & "|" & "(" & MyHeirarchy & ".CurrentMember," & MyLevel & "," & aSelf & ")" & "|"
		myReturn &= "," & "|"
		myReturn &= MyHowmuch.ToString & "|"
		myReturn &= "," & "|"
		myReturn &= MyCriteria & "|"
		myReturn &= ")" & "|"
		myReturn &= ")" & "|"

		Return myReturn
	End Function


	#End Region

	#Region " GetDescendantMemberBestString Function "
	''' <summary>
	''' Drills one table member down to the MyCount best descendants, ranked by a tuple built from
	''' the clicked cell: the axis set without that member, plus the TopCount, put in hierarchy
	''' order.
	''' </summary>
	Private Function GetDescendantMemberBestString(ByVal MyCellMember As ITableMember, ByVal MyLevel As String, ByVal MyCount As Integer, ByRef MyTableCell As ITableCell, Optional ByVal HierarchyCount As Integer = 2, Optional ByVal preserveAncestors As Boolean = False) As String
		Dim myReturn As String
		Dim mySelector As String = "SELF"
		If preserveAncestors = True Then
			mySelector = "SELF_AND_BEFORE"
		End If

		myReturn = ""

		myReturn = myReturn & "Hierarchize" & "|"
		myReturn = myReturn & "(" & "|"
		myReturn = myReturn & "{" & "|"
		myReturn = myReturn & "Filter" & "|"
		myReturn = myReturn & "(" & "|"
		myReturn = myReturn & "Extract" & "|"
		myReturn = myReturn & "(" & "|"
		myReturn = myReturn & NoDimensionPropertiesString & "|"
		myReturn = myReturn & "," & "|"
		' The hierarchy is cast to the server BaseObject to read its UniqueName; CType raises
		' InvalidCastException when the object is not of that type.
		myReturn = myReturn & CType(MyCellMember.Level.Heirarchy, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.BaseObject).UniqueName & "|"
		myReturn = myReturn & ")" & "|"
		myReturn = myReturn & "," & "|"
		myReturn = myReturn & "NOT " & CType(MyCellMember.Level.Heirarchy, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.BaseObject).UniqueName & ".CurrentMember IS  " & MyCellMember.Member.UniqueName & "|"
		myReturn = myReturn & ")" & "|"
		myReturn = myReturn & "," & "|"

		Dim aMdxString As String = ""

		' The ranking tuple collects the unique names of the cell's members that lie on the same
		' table axis as MyCellMember; for any other axis value no members are collected and the
		' tuple holds only the measure.
		Select Case MyCellMember.TableAxis
			Case TableAxisIndexEnum.AxisIndexColumn
				If MyTableCell.CellMembers IsNot Nothing AndAlso _
				   MyTableCell.CellMembers.Count > 0 Then
					Dim aTableMember As ITableMember
					For Each aTableMember In MyTableCell.CellMembers
						If aTableMember.TableAxis = TableAxisIndexEnum.AxisIndexColumn Then
							If aMdxString <> "" Then aMdxString = String.Concat(aMdxString, ",")
							aMdxString = String.Concat(aMdxString, aTableMember.Member.UniqueName)
						End If
					Next
				End If
			Case TableAxisIndexEnum.AxisIndexRow
				If MyTableCell.CellMembers IsNot Nothing AndAlso _
				   MyTableCell.CellMembers.Count > 0 Then
					Dim aTableMember As ITableMember
					For Each aTableMember In MyTableCell.CellMembers
						If aTableMember.TableAxis = TableAxisIndexEnum.AxisIndexRow Then
							If aMdxString <> "" Then aMdxString = String.Concat(aMdxString, ",")
							aMdxString = String.Concat(aMdxString, aTableMember.Member.UniqueName)
						End If
					Next
				End If
		End Select

		' The cell's measure closes the tuple, so column members [A].[x] and [B].[y] with measure
		' [Measures].[Sales] give "[A].[x],[B].[y],[Measures].[Sales]".
		If aMdxString <> "" Then aMdxString = String.Concat(aMdxString, ",")
		aMdxString = String.Concat(aMdxString, If(MyTableCell.QueryMeasure IsNot Nothing, MyTableCell.QueryMeasure.MeasureName, String.Empty))

		myReturn = myReturn & "TopCount" & "|" & "(" & "|"
		myReturn = myReturn & "Descendants" & "|" & "(" & MyCellMember.Member.UniqueName & "," & MyLevel & "," & mySelector & ")" & "|"
		myReturn = myReturn & "," & "|"
		myReturn = myReturn & MyCount.ToString & "|"
		myReturn = myReturn & "," & "|"
		' The collected names are wrapped in parentheses so TopCount receives them as one tuple
		' expression.
		myReturn = myReturn & "(" & aMdxString & ")" & "|"
		myReturn = myReturn & ")" & "|"
		myReturn = myReturn & "}" & "|"
		myReturn = myReturn & ")" & "|"

		Return myReturn
	End Function
	#End Region

	#Region " GetDescendantMemberWorstString Function "
	''' <summary>
	''' Mirror of GetDescendantMemberBestString that keeps the MyCount lowest-ranked descendants
	''' through BottomCount; the filtered set and ranking tuple are built the same way.
	''' </summary>
	Private Function GetDescendantMemberWorstString(ByVal MyCellMember As ITableMember, ByVal MyLevel As String, ByVal MyCount As Integer, ByRef MyTableCell As ITableCell, Optional ByVal HierarchyCount As Integer = 2, Optional ByVal preserveAncestors As Boolean = False) As String
		Dim myReturn As String
		Dim mySelector As String = "SELF"
		If preserveAncestors = True Then
			mySelector = "SELF_AND_BEFORE"
		End If

		myReturn = ""

		myReturn = myReturn & "Hierarchize" & "|"
		myReturn = myReturn & "(" & "|"
		myReturn = myReturn & "{" & "|"
		myReturn = myReturn & "Filter" & "|"
		myReturn = myReturn & "(" & "|"
		myReturn = myReturn & "Extract" & "|"
		myReturn = myReturn & "(" & "|"
		myReturn = myReturn & NoDimensionPropertiesString & "|"
		myReturn = myReturn & "," & "|"
		myReturn = myReturn & CType(MyCellMember.Level.Heirarchy, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.BaseObject).UniqueName & "|"
		myReturn = myReturn & ")" & "|"
		myReturn = myReturn & "," & "|"
		myReturn = myReturn & "NOT " & CType(MyCellMember.Level.Heirarchy, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.BaseObject).UniqueName & ".CurrentMember IS  " & MyCellMember.Member.UniqueName & "|"
		myReturn = myReturn & ")" & "|"
		myReturn = myReturn & "," & "|"
		Dim aMdxString As String = ""

		' Same tuple rule as the best variant: only cell members on MyCellMember's table axis
		' contribute.
		Select Case MyCellMember.TableAxis
			Case TableAxisIndexEnum.AxisIndexColumn
				If MyTableCell.CellMembers IsNot Nothing AndAlso _
				   MyTableCell.CellMembers.Count > 0 Then
					Dim aTableMember As ITableMember
					For Each aTableMember In MyTableCell.CellMembers
						If aTableMember.TableAxis = TableAxisIndexEnum.AxisIndexColumn Then
							If aMdxString <> "" Then aMdxString = String.Concat(aMdxString, ",")
							aMdxString = String.Concat(aMdxString, aTableMember.Member.UniqueName)
						End If
					Next
				End If
			Case TableAxisIndexEnum.AxisIndexRow
				If MyTableCell.CellMembers IsNot Nothing AndAlso _
				   MyTableCell.CellMembers.Count > 0 Then
					Dim aTableMember As ITableMember
					For Each aTableMember In MyTableCell.CellMembers
						If aTableMember.TableAxis = TableAxisIndexEnum.AxisIndexRow Then
							If aMdxString <> "" Then aMdxString = String.Concat(aMdxString, ",")
							aMdxString = String.Concat(aMdxString, aTableMember.Member.UniqueName)
						End If
					Next
				End If
		End Select

		If aMdxString <> "" Then aMdxString = String.Concat(aMdxString, ",")
		aMdxString = String.Concat(aMdxString, If(MyTableCell.QueryMeasure IsNot Nothing, MyTableCell.QueryMeasure.MeasureName, String.Empty))

		myReturn = myReturn & "BottomCount" & "|" & "(" & "|"
		myReturn = myReturn & "Descendants" & "|" & "(" & MyCellMember.Member.UniqueName & "," & MyLevel & "," & mySelector & ")" & "|"
		myReturn = myReturn & "," & "|"
		myReturn = myReturn & MyCount.ToString & "|"
		myReturn = myReturn & "," & "|"
		myReturn = myReturn & "(" & aMdxString & ")" & "|"
		myReturn = myReturn & ")" & "|"
		myReturn = myReturn & "}" & "|"
		myReturn = myReturn & ")" & "|"

		Return myReturn
	End Function
	#End Region

End Class

''' <summary>
''' Ordered collection of the axes of one query, holding a reference to the QueryResult it was
''' created with.
''' </summary>
Public Class QueryAxisObjects
    Inherits BaseCollectionObject

	''' <summary>
	''' Set once in the constructor and exposed read-only through QueryResult.
	''' </summary>
	Private mvarQueryResult As QueryResult

	Public Sub New(ByRef MyQueryResult As QueryResult)
		mvarQueryResult = MyQueryResult
	End Sub

	Public Overrides ReadOnly Property ModuleName() As String
		Get
			Return Me.GetType.FullName
		End Get
	End Property

	#Region " ObjectType Property "
    Public Overrides ReadOnly Property ObjectType() As ObjectTypeEnum
        Get
            Return ObjectTypeEnum.QueryAxisObjects
        End Get
    End Property
	#End Region

    ''' <summary>
    ''' Any exception from the lookup, such as an index out of range, is swallowed and Nothing is
    ''' returned, so callers must check for Nothing.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal MyIndex As Integer) As QueryAxisObject
        Get
            Try
                Return (CType(Me.List.Item(MyIndex), QueryAxisObject))
            Catch ex As System.Exception
                Return Nothing
            End Try
        End Get
    End Property

	#Region " QueryResult Property "
	Public ReadOnly Property QueryResult() As QueryResult
		Get
			Return mvarQueryResult
		End Get
	End Property
	#End Region


	#Region " Add Function "
	''' <summary>
	''' Creates and appends an axis from raw clause text; the new axis is returned so callers can
	''' adjust it further.
	''' </summary>
	Public Function Add(ByVal AxisClause As String) As QueryAxisObject
		Dim myReturn As New QueryAxisObject
		' Count is read before the append, so it equals the index the new axis will take.
		myReturn.AxisNumber = Me.Count
		myReturn.AxisWithMeasures = False		'default is false... until member categories are created
		' Assigning the clause triggers normalization and properties parsing before the axis is
		' added to the list.
		myReturn.AxisClause = AxisClause
		' Resolves to the Add(QueryAxisObject) overload, which appends at the end.
		Me.Add(myReturn)
		Return myReturn
	End Function

	Public Function Add(ByVal MyCategory As QueryAxisObject) As Integer
		' normally we expect that the member category's index property would be set
		' here, and then used to determine where in the collection to add the category.
		' But the interface currently doesn't support that, so we add the
		' member category to the end of the collection regardless.
		Me.Insert(Me.List.Count, MyCategory)
		' The index of the item just appended, i.e. the new count minus one.
		Return (Me.List.Count - 1)
	End Function
	#End Region

	#Region " Insert Sub "

	''' <summary>
	''' Inserts at the given position without changing the AxisNumber of this or any other axis.
	''' </summary>
	Public Sub Insert(ByVal MyIndex As Integer, ByVal MyCategory As QueryAxisObject)
		Me.List.Insert(MyIndex, MyCategory)
	End Sub

	#End Region

	#Region " Remove Sub "
	''' <summary>
	''' Removes the given axis from the list without renumbering the remaining axes.
	''' </summary>
	Public Sub Remove(ByVal MyCategory As QueryAxisObject)
		Me.List.Remove(MyCategory)
	End Sub
	#End Region

	#Region " Contains Function "
	Public Function Contains(ByVal MyCategory As QueryAxisObject) As Boolean
		Return (Me.List.Contains(MyCategory))
	End Function
	#End Region

End Class
