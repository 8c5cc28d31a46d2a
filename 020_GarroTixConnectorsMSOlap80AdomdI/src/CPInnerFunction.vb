' Turns one query-building function (its name, its parameters and a serialized helper string) into
' three outputs. GetFunctionMdx returns MDX text whose pieces are joined by "|". The default
' Caption property builds a display label from GetFunctionTemplate. PrepareWithMembers rebuilds
' WithExpression, a "|"-joined list of WITH MEMBER definitions, and it must run
' ExtractWithExpression first because that call resets the text and fills the shared
' mvarInternalMeasures list. Each helper-string parser splits FunctionHelperExpression into
' records on "€$€$€$€$€", attributes on "€€||€€||€€" and key/value pairs on "|=|;". Almost every
' branch reads only the first parameter; the second parameter matters only for sort direction.
Imports GarroTixCommonDefinitions.CommonStrings

Public Class CPInnerFunction
	''' <summary>
	''' Backing fields for the public properties. The parameter collection starts as a new empty
	''' instance, so Clone can add to the copy's collection without creating one first.
	''' </summary>
	Private mvarFunctionHelperExpression As String = "", _
		mvarFunctionIsLocal As Boolean = True, _
		mvarFunctionItemName As String = "", _
		mvarFunctionName As String = "", _
		mvarFunctionStandardOrder As Boolean = False, _
		mvarFunctionParameters As New CPInnerFunctionParameters, _
		mvarFunctionExpression As String = "", _
		mvarWithExpression As String = ""
	''' <summary>
	''' Assigned only after ExtractWithExpression passes all of its early exits. ExtractWithMeasures
	''' appends to it, so it has to be called after that assignment. An early exit keeps whatever an
	''' earlier run left here.
	''' </summary>
	Private mvarInternalMeasures As InternalMeasures

#Region "Public Properties"
	Public Property FunctionIsLocal() As Boolean
		Get
			Return mvarFunctionIsLocal
		End Get
		Set(ByVal Value As Boolean)
			mvarFunctionIsLocal = Value
		End Set
	End Property
	''' <summary>
	''' GetFunctionTemplate splits this on " -" for Order; a first part of "OrderByABC" drops the
	''' sort expression from the caption.
	''' </summary>
	Public Property FunctionItemName() As String
		Get
			Return mvarFunctionItemName
		End Get
		Set(ByVal Value As String)
			mvarFunctionItemName = Value
		End Set
	End Property
	''' <summary>
	''' Selects the branch in Caption, GetFunctionMdx and GetFunctionTemplate. The opening keyword
	''' in GetFunctionMdx is matched case-insensitively, but every Select Case on this value is
	''' case-sensitive, so "topcount" opens as "topcount|(|" and gets no count argument.
	''' </summary>
	Public Property FunctionName() As String
		Get
			Return mvarFunctionName
		End Get
		Set(ByVal Value As String)
			mvarFunctionName = Value
		End Set
	End Property
	Public Property FunctionStandardOrder() As Boolean
		Get
			Return mvarFunctionStandardOrder
		End Get
		Set(ByVal Value As Boolean)
			mvarFunctionStandardOrder = Value
		End Set
	End Property
	''' <summary>
	''' ExtractWithExpression and the DDLevel opening branch of GetFunctionMdx read Count with no
	''' Nothing check, so callers keep this non-null before using those members.
	''' </summary>
	Public Property FunctionParameters() As CPInnerFunctionParameters
		Get
			Return mvarFunctionParameters
		End Get
		Set(ByVal Value As CPInnerFunctionParameters)
			mvarFunctionParameters = Value
		End Set
	End Property
	''' <summary>
	''' Serialized records that describe calculated members and sets. The record, attribute and
	''' key/value separators are the ones named in the file overview. The parser used depends on
	''' whether the text contains ISSERVERDEFINED, "TYPE|=|;LCS", or has eight-field records.
	''' </summary>
	Public Property FunctionHelperExpression() As String
		Get
			Return mvarFunctionHelperExpression
		End Get
		Set(ByVal Value As String)
			mvarFunctionHelperExpression = Value
		End Set
	End Property
	''' <summary>
	''' Used verbatim as the opening text for DDMember, DDSet, DUMember and DUSet in GetFunctionMdx.
	''' No "(" is added after it, so it must carry its own.
	''' </summary>
	Public Property FunctionExpression() As String
		Get
			Return mvarFunctionExpression
		End Get
		Set(ByVal Value As String)
			mvarFunctionExpression = Value
		End Set
	End Property
	''' <summary>
	''' Rebuilt by PrepareWithMembers and ExtractWithExpression as "|"-separated WITH MEMBER
	''' definitions. Anything assigned here is lost on the next PrepareWithMembers call.
	''' </summary>
	Public Property WithExpression() As String
		Get
			Return mvarWithExpression
		End Get
		Set(ByVal Value As String)
			mvarWithExpression = Value
		End Set
	End Property
	''' <summary>
	''' Builds a label from FunctionName plus GetFunctionTemplate, then strips the "[Measures]."
	''' prefix and all brackets. For example, Order with MyName "Sales", tuple "[Measures].[Amount]"
	''' and direction DESC becomes "Order(Sales, Amount, DESC)".
	''' </summary>
	Default Public ReadOnly Property Caption(ByVal MyName As String) As String
		Get
			Dim MyStr As String = ""
			' Filter with a negating operator leaves out MyName because the template already
			' returns the whole NOT(...) list. The line break the template starts with is not
			' removed in this branch.
			If FunctionName = "Filter" AndAlso FunctionParameters IsNot Nothing AndAlso FunctionParameters.Count > 0 AndAlso (FunctionParameters.Item(0).ParameterOperator = CPInnerFunctionOperator.OperatorNot _
				Or FunctionParameters.Item(0).ParameterOperator = CPInnerFunctionOperator.OperatorNotIsEmpty _
				Or FunctionParameters.Item(0).ParameterOperator = CPInnerFunctionOperator.OperatorNotNull) Then
				MyStr = MyStr & FunctionName & "(" & Me.GetFunctionTemplate & ")"
				If MyStr <> "" Then
					MyStr = Replace(MyStr, "[Measures].", "")
					MyStr = Replace(MyStr, "[", "")
					MyStr = Replace(MyStr, "]", "")
				End If
			ElseIf FunctionName = "DDLevel" Then
				MyStr = MyStr & FunctionName & "(" & Me.GetFunctionTemplate & ")"
				If MyStr <> "" Then
					MyStr = Replace(MyStr, vbCrLf, "")
					MyStr = Replace(MyStr, "[Measures].", "")
					MyStr = Replace(MyStr, "[", "")
					MyStr = Replace(MyStr, "]", "")
					MyStr = Replace(MyStr, "Descendants(", "")
					MyStr = Replace(MyStr, ", SELF)", "")
				End If
			ElseIf FunctionName = "DDMember" Then
				MyStr = MyStr & FunctionName & "(" & Me.GetFunctionTemplate & ")"
				If MyStr <> "" Then
					MyStr = Replace(MyStr, vbCrLf, "")
					MyStr = Replace(MyStr, "[Measures].", "")
					MyStr = Replace(MyStr, "[", "")
					MyStr = Replace(MyStr, "]", "")
					MyStr = Replace(MyStr, "Descendants(", "")
					MyStr = Replace(MyStr, ", SELF)", "")
				End If
			ElseIf FunctionName = "DDSet" Then
				MyStr = MyStr & FunctionName & "(" & Me.GetFunctionTemplate & ")"
				If MyStr <> "" Then
					MyStr = Replace(MyStr, vbCrLf, "")
					MyStr = Replace(MyStr, "[Measures].", "")
					MyStr = Replace(MyStr, "[", "")
					MyStr = Replace(MyStr, "]", "")
					MyStr = Replace(MyStr, "Descendants(", "")
					MyStr = Replace(MyStr, ", SELF)", "")
				End If
			Else
				' Every other name puts MyName directly before the template with no separator.
				' This is why templates that start with ", " read as extra arguments, while
				' Head(Sales5) shows the count run into the name.
				MyStr = MyStr & FunctionName & "(" & MyName & Me.GetFunctionTemplate & ")"
				If MyStr <> "" Then
					MyStr = Replace(MyStr, "[Measures].", "")
					MyStr = Replace(MyStr, "[", "")
					MyStr = Replace(MyStr, "]", "")
				End If
			End If
			Return MyStr
		End Get
	End Property
#End Region

#Region "Public Methods"
	''' <summary>
	''' Copies the scalar settings and deep-copies each parameter through its own Clone into the new
	''' instance's collection. mvarInternalMeasures is not copied, so the copy needs
	''' ExtractWithExpression or PrepareWithMembers before its WithExpression is rebuilt.
	''' </summary>
	Public Function Clone() As CPInnerFunction
		Dim MyItem As New CPInnerFunction
		Dim MyParameter As CPInnerFunctionParameter

		MyItem.FunctionIsLocal = Me.FunctionIsLocal
		MyItem.FunctionItemName = Me.FunctionItemName
		MyItem.FunctionName = Me.FunctionName
		MyItem.FunctionStandardOrder = Me.FunctionStandardOrder
		MyItem.FunctionExpression = Me.FunctionExpression
		MyItem.WithExpression = Me.WithExpression
		MyItem.FunctionHelperExpression = Me.FunctionHelperExpression
		' When the source collection is Nothing, the copy keeps its own new empty collection.
		If Me.FunctionParameters IsNot Nothing AndAlso Me.FunctionParameters.Count >= 0 Then
			For Each MyParameter In Me.FunctionParameters
				MyItem.FunctionParameters.Add(MyParameter.Clone)
			Next
		End If

		Return MyItem
	End Function

	''' <summary>
	''' Rebuilds mvarWithExpression in two parts. First come the measure definitions gathered by
	''' ExtractWithExpression. Then comes one definition for each name in the first parameter's
	''' members expression that can be resolved from the helper string or the cube. Names that
	''' cannot be resolved are skipped silently.
	''' </summary>
	Public Sub PrepareWithMembers(ByRef MyCube As Cube)
		Dim MyExpression As String
		Dim MyParameter As CPInnerFunctionParameter
		Dim MyStringColl As GarroTix.Strings.StringCollection
		Dim MyFunctionHelperExpressions() As String
		Dim i As Integer
		Dim Mye As Exception

		mvarWithExpression = ""
		' ExtractWithExpression also resets the text and leaves each definition it adds followed
		' by "|", e.g. "A|".
		Me.ExtractWithExpression(MyCube)

		' Turns Nothing into "" so the later comparisons and concatenations work on a string.
		If String.IsNullOrEmpty(mvarWithExpression) Then
			mvarWithExpression = ""
		End If

		' With no parameters, a null first parameter or an empty ParameterExpression, only the
		' measure part from ExtractWithExpression remains.
		If FunctionParameters Is Nothing Then
			Exit Sub
		Else
			If FunctionParameters.Count <= 0 Then
				Exit Sub
			End If

			MyParameter = FunctionParameters.Item(0)

			If MyParameter Is Nothing Then
				Exit Sub
			End If

			If String.IsNullOrEmpty(MyParameter.ParameterExpression) Then
				Exit Sub
			End If

			MyExpression = String.Empty

			' The names to resolve come from ParameterMembersExpression, not from the
			' ParameterExpression checked just above.
			MyExpression = MyParameter.ParameterMembersExpression

			If String.IsNullOrEmpty(MyExpression) Then
				Exit Sub
			End If

			MyStringColl = New GarroTix.Strings.StringCollection

			' Empty pieces are dropped. For example, "A||B|" splits into "A", "", "B", "" and
			' yields A and B.
			If MyExpression.Contains("|") Then
				Try
					MyFunctionHelperExpressions = MyExpression.Split("|"c)

					If MyFunctionHelperExpressions Is Nothing Then
						Exit Try
					End If

					If MyFunctionHelperExpressions.Length <= 0 Then
						Exit Try
					End If

					For i = MyFunctionHelperExpressions.GetLowerBound(0) To MyFunctionHelperExpressions.GetUpperBound(0)
						If Not MyFunctionHelperExpressions(i) = "" Then
							MyFunctionHelperExpressions(i) = MyFunctionHelperExpressions(i).Replace("|", "")
							If Not MyFunctionHelperExpressions(i) = "" Then
								MyStringColl.Add(MyFunctionHelperExpressions(i))
							End If
						End If
					Next
				Catch Mye
					'do nothing
				End Try
			Else
				' A value with no pipe is treated as one name, taken whole.
				MyStringColl.Add(MyExpression)
			End If

			If MyStringColl.Count > 0 Then
				Dim MyLCM As LocalCalculatedMember
				Dim MyMember As Member
				Dim MyLocalCalcSet As LocalCalculatedSet

				' Resolution order for each name: local calculated set, then server member mapped
				' to a local calculated member, then a new-format record, then the cube's local
				' calculated members by raw name, then an old eight-field record.
				For i = 0 To MyStringColl.Count - 1
					MyLCM = Nothing

					' A matching LCS record wins, and the member lookups below are not tried for
					' that name.
					MyLocalCalcSet = Me.ExtractDefinitionFromHelperString_Newversion_LCS(MyStringColl(i), MyCube)

					If MyLocalCalcSet IsNot Nothing Then
						' The separator is added whenever the text is non-empty, including right
						' after the trailing "|" left by ExtractWithExpression.
						If Not mvarWithExpression = "" Then
							mvarWithExpression = mvarWithExpression & "|"
						End If

						mvarWithExpression = mvarWithExpression & MyLocalCalcSet.WithMemberExpression
					Else

						If True Then
							' Gives a cube member only when a server-defined record's UNIQUENAME
							' matches the name. That member's unique name is then looked up among
							' the cube's local calculated members.
							MyMember = Me.ExtractDefinitionFromHelperString_Newversion_ServerMember(MyStringColl(i), MyCube)
							If MyMember IsNot Nothing Then
								MyLCM = MyCube.LocalCalculatedMemberFromUniqueName(MyMember.UniqueName)
							End If

							If MyLCM Is Nothing Then
								' Builds a new LocalCalculatedMember from a client-defined record
								' whose UNIQUENAMETOCOMPARE matches the name.
								MyLCM = Me.ExtractDefinitionFromHelperString_Newversion(MyStringColl(i), MyCube)
							End If
						End If

						If MyLCM Is Nothing Then
							' Uses the name as a unique name directly, for members already
							' registered on the cube.
							MyLCM = MyCube.LocalCalculatedMemberFromUniqueName(MyStringColl(i))
						End If

						If Not MyLCM Is Nothing Then
							If Not mvarWithExpression = "" Then
								mvarWithExpression = mvarWithExpression & "|"
							End If

							mvarWithExpression = mvarWithExpression & MyLCM.WithMemberExpression
						Else
							' Last fallback is the eight-field record format. If it finds nothing,
							' the name adds nothing to the text.
							MyLCM = Me.ExtractDefinitionFromHelperString(MyStringColl(i), MyCube)
							If MyLCM Is Nothing Then
								GoTo NextItem
							End If
							If Not mvarWithExpression = "" Then
								mvarWithExpression = mvarWithExpression & "|"
							End If
							mvarWithExpression = mvarWithExpression & MyLCM.WithMemberExpression
						End If
NextItem:
					End If
				Next
			End If
		End If
	End Sub

	''' <summary>
	''' Scans the helper records for a server-defined one whose UNIQUENAME equals NameString,
	''' ignoring case, and returns the cube member with that unique name. It returns Nothing when
	''' there is no match or on error.
	''' </summary>
	Private Function ExtractDefinitionFromHelperString_Newversion_ServerMember(ByVal NameString As String, ByVal MyCube As Cube) As Member
		Dim MyFunctionHelperExpressions() As String
		Dim MyExpression As String = FunctionHelperExpression
		Dim MyCalculatedMember As LocalCalculatedMember = Nothing
		Dim MyExecutionTree As String = "NO"
		Dim MyExpressionItems() As String
		Dim MyString As String
		Dim MyTupleExpression() As String
		Dim MyItemToCompare As String = "", MyAttributeString As String

		' Rejects the whole helper string early when the marker appears nowhere in it.
		If MyExpression.Contains("ISSERVERDEFINED") = False Then
			Return Nothing
		End If

		MyFunctionHelperExpressions = Split(MyExpression, "€$€$€$€$€")

		If MyFunctionHelperExpressions.Length < 1 Then
			Return Nothing
		End If

		Try
			MyExecutionTree = "NO"

			' Records whose ISSERVERDEFINED is missing, empty or "NO" are skipped. The scan
			' stops at the first other record that has no UNIQUENAME, and records after it are
			' never compared.
			For Each MyString In MyFunctionHelperExpressions
				' A record such as "ISSERVERDEFINED|=|;YES€€||€€||€€UNIQUENAME|=|;[D].[X]" becomes
				' two attributes, and each attribute becomes a key and a value.
				MyExpressionItems = Split(MyString, "€€||€€||€€")

				MyExecutionTree = "NO"

				For Each MyAttributeString In MyExpressionItems
					' Only an exact two-part split counts. A value that itself contains "|=|;"
					' gives three or more parts and is ignored.
					MyTupleExpression = Split(MyAttributeString, "|=|;")
					If MyTupleExpression.Length = 2 Then
						If Not String.IsNullOrEmpty(MyTupleExpression(1)) Then
							' The first non-empty ISSERVERDEFINED value is used. Any value other
							' than "NO", e.g. "YES" or "TRUE", marks the record as server-defined
							' here.
							If MyTupleExpression(0) = "ISSERVERDEFINED" Then
								MyExecutionTree = MyTupleExpression(1)
								Exit For
							End If
						End If
					End If
				Next

				If MyExecutionTree = "NO" Then
					Continue For
				End If

				MyItemToCompare = ""

				For Each MyAttributeString In MyExpressionItems
					MyTupleExpression = Split(MyAttributeString, "|=|;")

					If MyTupleExpression.Length = 2 Then
						If Not String.IsNullOrEmpty(MyTupleExpression(1)) Then
							If MyTupleExpression(0) = "UNIQUENAME" Then
								MyItemToCompare = MyTupleExpression(1)
								Exit For
							End If
						End If
					End If
				Next

				If String.IsNullOrEmpty(MyItemToCompare) Then
					Return Nothing
				End If

				' The record's UNIQUENAME, not NameString, is passed to the cube lookup, so the
				' result keeps the record's own casing.
				If MyItemToCompare.ToUpper = NameString.ToUpper Then
					'BUSCA DEL MEMBRO DEL SERVIDOR
					Return MyCube.MemberFromUniqueName(MyItemToCompare)

				End If
			Next


		Catch Mye As Exception
			' Any exception shows an error dialog and then falls through to return Nothing.
			MessageBox.Show("Failed to reconstruct calculated member inside function.", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)

		End Try

		Return Nothing
	End Function

	''' <summary>
	''' Parses client-defined records and builds a LocalCalculatedMember on the default member of
	''' the record's hierarchy. It fills the member from the record's attributes and returns the
	''' first non-LCS record whose UNIQUENAMETOCOMPARE equals NameString, ignoring case.
	''' </summary>
	Private Function ExtractDefinitionFromHelperString_Newversion(ByVal NameString As String, ByVal MyCube As Cube) As LocalCalculatedMember
		Dim MyFunctionHelperExpressions() As String
		Dim MyExpression As String = FunctionHelperExpression
		Dim MyCalculatedMember As LocalCalculatedMember = Nothing
		Dim MyType As String = ""
		Dim MyExecutionTree As String
		Dim MyExpressionItems() As String
		Dim MyString As String
		Dim MyName As String = ""
		Dim MyTupleExpression() As String
		Dim MyItemToCompare As String = "", MyAttributeString As String
		Dim MyHeirarchy As Heirarchy, MyMember As Member

		MyType = ""

		' The marker must appear somewhere in the helper string, even though the records this
		' function accepts are the ones not marked "YES".
		If MyExpression.Contains("ISSERVERDEFINED") = False Then
			Return Nothing
		End If

		MyFunctionHelperExpressions = Split(MyExpression, "€$€$€$€$€")

		If MyFunctionHelperExpressions.Length < 1 Then
			Return Nothing
		End If

		Try
			For Each MyString In MyFunctionHelperExpressions
				MyExpressionItems = Split(MyString, "€€||€€||€€")

				MyName = ""
				MyExecutionTree = "NO"

				For Each MyAttributeString In MyExpressionItems
					MyTupleExpression = Split(MyAttributeString, "|=|;")
					If MyTupleExpression.Length = 2 Then
						If Not String.IsNullOrEmpty(MyTupleExpression(1)) Then
							If MyTupleExpression(0) = "ISSERVERDEFINED" Then
								' Only an exact "YES" marks a record as server-defined here. A
								' record with "TRUE" is treated as server-defined by the
								' ServerMember parser but is parsed here as client-defined.
								If MyTupleExpression(1) = "YES" Then
									MyExecutionTree = "YES"
								End If
								Exit For
							End If
						End If
					End If
				Next

				If MyExecutionTree = "YES" Then
					Continue For
				End If

				MyHeirarchy = Nothing
				MyType = ""
				MyItemToCompare = ""

				For Each MyAttributeString In MyExpressionItems
					MyTupleExpression = Split(MyAttributeString, "|=|;")

					If MyTupleExpression.Length = 2 Then
						If Not String.IsNullOrEmpty(MyTupleExpression(1)) Then
							If MyTupleExpression(0) = "HIERARCHY" Then
								' The first non-empty HIERARCHY value is used. MyName is reset for
								' each record, so a record without one is skipped at the hierarchy
								' check below.
								MyName = MyTupleExpression(1)
								Exit For
							End If
						End If
					End If
				Next

				If Not MyName = "" Then
					MyHeirarchy = MyCube.HeirarchyFromUniqueName(MyName)
				End If

				If MyHeirarchy Is Nothing Then
					Continue For
				End If

				' The new member is based on the default member of the hierarchy's first level. A
				' record whose hierarchy or default member is not in the cube is skipped.
				MyMember = MyCube.MemberFromUniqueName(MyHeirarchy.Levels.Item(0).HierarchyDefaultMember)
				If MyMember Is Nothing Then
					Continue For
				End If

				MyCalculatedMember = New LocalCalculatedMember(MyMember)

				For Each MyAttributeString In MyExpressionItems
					MyTupleExpression = Split(MyAttributeString, "|=|;")

					If MyTupleExpression.Length = 2 Then
						If Not String.IsNullOrEmpty(MyTupleExpression(1)) Then
							If MyTupleExpression(0) = "UNIQUENAME" Then
								' No Exit For here, so when a key appears twice the later value
								' overwrites the earlier one.
								MyCalculatedMember.UniqueName = MyTupleExpression(1)
							ElseIf MyTupleExpression(0) = "CAPTION" Then
								MyCalculatedMember.Caption = MyTupleExpression(1)
							ElseIf MyTupleExpression(0) = "NAME" Then
								MyCalculatedMember.Name = MyTupleExpression(1)
							ElseIf MyTupleExpression(0) = "EXPRESSION" Then
								MyCalculatedMember.Expression = MyTupleExpression(1)
							ElseIf MyTupleExpression(0) = "UNIQUENAMETOCOMPARE" Then
								MyItemToCompare = MyTupleExpression(1)
							ElseIf MyTupleExpression(0) = "TYPE" Then
								MyType = MyTupleExpression(1)
							End If
						End If
					End If
				Next

				' Sets are left to the LCS parser, so a matching LCS record never comes back as a
				' member.
				If MyType = "LCS" Then
					Continue For
				End If

				' The match is on UNIQUENAMETOCOMPARE, not UNIQUENAME. A record without that key
				' compares "", which never equals the non-empty names PrepareWithMembers passes
				' in.
				If MyItemToCompare.ToUpper = NameString.ToUpper Then
					Return MyCalculatedMember
				End If

			Next


		Catch Mye As Exception
			MessageBox.Show("Failed to reconstruct calculated member inside function.", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)

		End Try

		Return Nothing
	End Function

	''' <summary>
	''' Works like the member parser but accepts only TYPE exactly "LCS" and builds a
	''' LocalCalculatedSet on the record's hierarchy. It returns the first one whose
	''' UNIQUENAMETOCOMPARE matches NameString, ignoring case.
	''' </summary>
	Private Function ExtractDefinitionFromHelperString_Newversion_LCS(ByVal NameString As String, ByVal MyCube As Cube) As LocalCalculatedSet
		Dim MyFunctionHelperExpressions() As String
		Dim MyExpression As String = FunctionHelperExpression
		Dim MyCalculatedMember As LocalCalculatedSet = Nothing
		Dim MyType As String = ""
		Dim MyExecutionTree As String
		Dim MyExpressionItems() As String
		Dim MyString As String
		Dim MyName As String = ""
		Dim MyTupleExpression() As String
		Dim MyItemToCompare As String = "", MyAttributeString As String
		Dim MyHeirarchy As Heirarchy, MyMember As Member

		MyType = ""

		If MyExpression.Contains("ISSERVERDEFINED") = False Then
			Return Nothing
		End If


		' Quick rejection: without a TYPE=LCS pair anywhere in the helper string, no record can
		' pass the type check below.
		If MyExpression.Contains("TYPE|=|;LCS") = False Then
			Return Nothing
		End If

		MyFunctionHelperExpressions = Split(MyExpression, "€$€$€$€$€")

		If MyFunctionHelperExpressions.Length < 1 Then
			Return Nothing
		End If

		Try
			For Each MyString In MyFunctionHelperExpressions
				MyExpressionItems = Split(MyString, "€€||€€||€€")

				MyName = ""
				MyExecutionTree = "NO"

				For Each MyAttributeString In MyExpressionItems
					MyTupleExpression = Split(MyAttributeString, "|=|;")
					If MyTupleExpression.Length = 2 Then
						If Not String.IsNullOrEmpty(MyTupleExpression(1)) Then
							If MyTupleExpression(0) = "ISSERVERDEFINED" Then
								If MyTupleExpression(1) = "YES" Then
									MyExecutionTree = "YES"
								End If
								Exit For
							End If
						End If
					End If
				Next

				If MyExecutionTree = "YES" Then
					Continue For
				End If

				MyHeirarchy = Nothing
				MyType = ""
				MyItemToCompare = ""

				For Each MyAttributeString In MyExpressionItems
					MyTupleExpression = Split(MyAttributeString, "|=|;")

					If MyTupleExpression.Length = 2 Then
						If Not String.IsNullOrEmpty(MyTupleExpression(1)) Then
							If MyTupleExpression(0) = "HIERARCHY" Then
								MyName = MyTupleExpression(1)
								Exit For
							End If
						End If
					End If
				Next

				If Not MyName = "" Then
					MyHeirarchy = MyCube.HeirarchyFromUniqueName(MyName)
				End If

				If MyHeirarchy Is Nothing Then
					Continue For
				End If

				' The set is built from the hierarchy, but a record whose hierarchy default member
				' is missing from the cube is still skipped.
				MyMember = MyCube.MemberFromUniqueName(MyHeirarchy.Levels.Item(0).HierarchyDefaultMember)
				If MyMember Is Nothing Then
					Continue For
				End If

				MyCalculatedMember = New LocalCalculatedSet(MyHeirarchy)

				For Each MyAttributeString In MyExpressionItems
					MyTupleExpression = Split(MyAttributeString, "|=|;")

					If MyTupleExpression.Length = 2 Then
						If Not String.IsNullOrEmpty(MyTupleExpression(1)) Then
							If MyTupleExpression(0) = "UNIQUENAME" Then
								MyCalculatedMember.UniqueName = MyTupleExpression(1)
							ElseIf MyTupleExpression(0) = "CAPTION" Then
								MyCalculatedMember.Caption = MyTupleExpression(1)
							ElseIf MyTupleExpression(0) = "NAME" Then
								MyCalculatedMember.Name = MyTupleExpression(1)
							ElseIf MyTupleExpression(0) = "EXPRESSION" Then
								MyCalculatedMember.Expression = MyTupleExpression(1)
							ElseIf MyTupleExpression(0) = "UNIQUENAMETOCOMPARE" Then
								MyItemToCompare = MyTupleExpression(1)
							ElseIf MyTupleExpression(0) = "TYPE" Then
								MyType = MyTupleExpression(1)
							End If
						End If
					End If
				Next

				' Records with any other TYPE, or with none, are left to the member parsers.
				If Not MyType = "LCS" Then
					Continue For
				End If

				If MyItemToCompare.ToUpper = NameString.ToUpper Then
					Return MyCalculatedMember
				End If

			Next


		Catch Mye As Exception
			MessageBox.Show("Failed to reconstruct calculated member inside function.", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)

		End Try

		Return Nothing
	End Function


	''' <summary>
	''' Reads the positional format, where a record has exactly eight attribute fields. Field 0 is
	''' both the compare key and the unique name; 1 is the expression; 4 is the hierarchy; 5 is the
	''' base member; 6 is the name and 7 the caption. Fields 2 and 3 are not read.
	''' </summary>
	Private Function ExtractDefinitionFromHelperString(ByVal NameString As String, ByVal MyCube As Cube) As LocalCalculatedMember
		Dim MyExpression As String = FunctionHelperExpression
		Dim MyCalculatedMember As LocalCalculatedMember = Nothing
		Dim MyParameters() As String = Split(MyExpression, "€$€$€$€$€")
		Dim MyString() As String, MyParameterString As String, MyName As String
		Dim MyHeirarchy As Heirarchy, MyMember As Member

		If MyParameters.Length < 1 Then
			' Leaving here returns Nothing, since the function's result was never set.
			Exit Function
		End If

		Try
			For Each MyParameterString In MyParameters
				MyString = Split(MyParameterString, "€€||€€||€€")

				' Records with any other field count are ignored. This includes new-format
				' key/value records with a different number of attributes.
				If MyString.Length <> 8 Then
					GoTo nextItem
				Else
					' Field 0 is compared with NameString ignoring case; the first match that
					' resolves in the cube is returned.
					If MyString(0).ToUpper = NameString.ToUpper Then
						MyName = ""
						MyHeirarchy = MyCube.HeirarchyFromUniqueName(MyString(4))
						If MyHeirarchy Is Nothing Then
							GoTo nextItem
						End If
						MyMember = MyCube.MemberFromUniqueName(MyString(5))
						If MyMember Is Nothing Then
							GoTo nextItem
						End If

						MyCalculatedMember = New LocalCalculatedMember(MyMember)

						MyCalculatedMember.UniqueName = MyString(0)

						MyCalculatedMember.Name = MyString(6)
						MyCalculatedMember.Caption = MyString(7)
						MyCalculatedMember.Expression = MyString(1)

						Return MyCalculatedMember


					End If
				End If

nextItem:
			Next

		Catch Mye As Exception
			MessageBox.Show("Failed to reconstruct calculated member inside function.", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)

		End Try

		' Still Nothing when no record matched or an exception was reported, because the member is
		' assigned only just before its own Return.
		Return MyCalculatedMember


	End Function

	''' <summary>
	''' Collects the user-defined measure named by the first parameter together with the measures
	''' its WITH MEMBER text mentions. It then writes each of their non-empty WITH MEMBER
	''' definitions into mvarWithExpression, each followed by "|".
	''' </summary>
	Public Sub ExtractWithExpression(ByRef MyCube As Cube)
		Dim MyMeasureName As String, MyString As String = "", MyDimension As String, MyParameter As CPInnerFunctionParameter = Nothing, MyLevels As Levels
		Dim i As Integer, j As Integer
		Dim MyInternalMeasure As Measure, MyLevel As Level
		Dim MyUserMeasureGroup As CPMeasureGroup, MyUserMeasureGroups As CPMeasureGroups
		Dim MyInternalMeasures As InternalMeasures
		Dim MyInternalCPStrings As GarroTix.Strings.CPStrings


		mvarWithExpression = ""
		MyString = ""
		MyParameter = Nothing

		' Only the first parameter is read. Its ParameterExpression must be the exact unique name
		' of a measure.
		If FunctionParameters.Count > 0 Then
			MyParameter = FunctionParameters(0)
		End If

		If Not MyParameter Is Nothing AndAlso Not MyParameter.ParameterExpression Is Nothing Then
			If Not MyParameter.ParameterExpression.Equals(String.Empty) Then
				MyString = MyParameter.ParameterExpression
			End If
		End If

		' With no name to look for, mvarWithExpression stays "" and mvarInternalMeasures is not
		' touched.
		If MyString = "" Then
			Exit Sub
		End If

		' The local list deduplicates by unique name, so a measure in both the default and the
		' user groups is kept once.
		MyInternalMeasures = New InternalMeasures()

		If MyCube Is Nothing Then
			Exit Sub
		End If

		If MyCube.MeasureDimensions Is Nothing Then
			Exit Sub
		End If

		If MyCube.MeasureDimensions.Count <= 0 Then
			Exit Sub
		End If

		' Reads the levels of the first hierarchy of the first measure dimension, and assumes that
		' hierarchy exists whenever the dimension collection is non-empty.
		MyLevels = MyCube.MeasureDimensions(0).Heirarchies(0).Levels
		If MyLevels IsNot Nothing AndAlso MyLevels.Count > 0 Then

			For Each MyLevel In MyLevels
				'****MEASURES DIMENSION EXPLORATION****************************************
				MyUserMeasureGroups = MyLevel.DefaultMeasureGroups
				If Not MyUserMeasureGroups Is Nothing AndAlso MyUserMeasureGroups.Count > 0 Then

					For Each MyUserMeasureGroup In MyUserMeasureGroups
						If Not MyUserMeasureGroup.Measures Is Nothing AndAlso MyUserMeasureGroup.Measures.Count > 0 Then

							For Each MyInternalMeasure In MyUserMeasureGroup.Measures
								MyInternalMeasures.Add(MyInternalMeasure)
							Next
						End If
					Next
				End If

				MyUserMeasureGroups = MyLevel.UserMeasureGroups
				If Not MyUserMeasureGroups Is Nothing AndAlso MyUserMeasureGroups.Count > 0 Then

					For Each MyUserMeasureGroup In MyUserMeasureGroups
						If Not MyUserMeasureGroup.Measures Is Nothing AndAlso MyUserMeasureGroup.Measures.Count > 0 Then

							For Each MyInternalMeasure In MyUserMeasureGroup.Measures
								MyInternalMeasures.Add(MyInternalMeasure)
							Next
						End If
					Next
				End If
				'******************************************************************************
			Next
		End If

		If MyInternalMeasures Is Nothing Then
			Exit Sub
		End If

		If MyInternalMeasures.Count <= 0 Then
			Exit Sub
		End If

		' The lookup is case-sensitive, and only UserDefined measures go on. Built-in measures
		' produce no WITH text.
		If MyInternalMeasures.Item(MyString) Is Nothing Then
			Exit Sub
		End If

		If MyInternalMeasures.Item(MyString).MeasureScope <> MeasureScopeEnum.UserDefined Then
			Exit Sub
		End If

		' Replaces the shared list with the single measure found, which becomes the seed for
		' finding referenced measures.
		mvarInternalMeasures = New InternalMeasures()
		mvarInternalMeasures.Add(MyInternalMeasures.Item(MyString))

		'************************************************************************************************
		'DETECCION DE LOS MEMBROS USADOS internamente en los WITH MEMBERS
		If mvarInternalMeasures.Count > 0 Then
			MyInternalCPStrings = New GarroTix.Strings.CPStrings

			' Unique names gathered here: the seed, plus every other measure in the seed's level
			' user groups whose unique name appears in the seed's WITH MEMBER text. References are
			' followed one level deep only.
			For Each MyInternalMeasure In mvarInternalMeasures
				MyInternalCPStrings.Add(MyInternalMeasure.UniqueName)
			Next

			For Each MyInternalMeasure In mvarInternalMeasures
				Me.ExtractAdditionMeasures(MyInternalCPStrings, MyInternalMeasure)
			Next

			If MyInternalCPStrings.Count > 0 Then
				' The list is cleared and refilled from the cube's MeasureLevel. Only measures
				' with a non-empty WITH MEMBER text come back, so a seed with empty text drops
				' out.
				mvarInternalMeasures.Clear()

				For i = 0 To MyInternalCPStrings.Count - 1
					Me.ExtractWithMeasures(MyCube, MyInternalCPStrings.Item(i))
				Next
			End If
		End If
		'************************************************************************************************

		If mvarInternalMeasures.Count > 0 Then
			' Definitions are joined with a trailing "|" on each, e.g. "A|B|". PrepareWithMembers
			' builds on that text.
			For Each MyInternalMeasure In mvarInternalMeasures
				If Not MyInternalMeasure.WithMemberExpression = "" Then
					mvarWithExpression = mvarWithExpression & MyInternalMeasure.WithMemberExpression & "|"
				End If
			Next
		End If
	End Sub

	''' <summary>
	''' Adds to MyStrings the unique name of every other measure in MyMeasure's level user groups
	''' whose name occurs in MyMeasure's WITH MEMBER text, ignoring case. For example,
	''' "[Measures].[Cost]" is added when the text contains "[measures].[cost] * 2".
	''' </summary>
	Private Sub ExtractAdditionMeasures(ByRef MyStrings As GarroTix.Strings.CPStrings, ByRef MyMeasure As Measure)
		Dim MyUserMeasureGroup As CPMeasureGroup, MyAdditionalMeasure As Measure

		Try

			' Because the parameter is ByRef, a collection created here is passed back to the
			' caller.
			If MyStrings Is Nothing Then
				MyStrings = New GarroTix.Strings.CPStrings
			End If

			' A measure with no level, or a level with no user groups, adds nothing. An exception
			' part way through is swallowed and keeps the names added so far.
			If MyMeasure.Level Is Nothing Then
				Exit Sub
			End If

			If MyMeasure.Level.UserMeasureGroups Is Nothing Then
				Exit Sub
			End If

			If MyMeasure.Level.UserMeasureGroups.Count <= 0 Then
				Exit Sub
			End If

			For Each MyUserMeasureGroup In MyMeasure.Level.UserMeasureGroups
				If MyUserMeasureGroup.Measures.Count > 0 Then
					For Each MyAdditionalMeasure In MyUserMeasureGroup.Measures
						'No capture el mismo measure
						If Not MyAdditionalMeasure.UniqueName.Equals(MyMeasure.UniqueName) Then
							'Solo los editados entran ya q el misma al incluirse en la definicion debe ser un calculado
							If MyMeasure.WithMemberExpression.ToUpper().Contains(MyAdditionalMeasure.UniqueName.ToUpper) Then
								MyStrings.Add(MyAdditionalMeasure.UniqueName)
							End If
						End If
					Next
				End If
			Next

		Catch Exc As Exception

		End Try
	End Sub

	''' <summary>
	''' Appends to mvarInternalMeasures each measure in the cube's MeasureLevel user groups whose
	''' unique name equals MyUniqueName exactly and whose WITH MEMBER text is non-empty. Exceptions
	''' are swallowed, so a failed lookup just adds nothing.
	''' </summary>
	Private Sub ExtractWithMeasures(ByRef MyCube As Cube, ByRef MyUniqueName As String)
		Dim MyUserMeasureGroup As CPMeasureGroup, MyInternalMeasure As Measure, MyMeasureLevel As Level
		
		Try
			If MyCube Is Nothing Then
				Exit Sub
			End If

			If MyCube.MeasureLevel Is Nothing Then
				Exit Sub
			End If

			MyMeasureLevel = MyCube.MeasureLevel

			If MyMeasureLevel.UserMeasureGroups Is Nothing Then
				Exit Sub
			End If

			If MyMeasureLevel.UserMeasureGroups.Count <= 0 Then
				Exit Sub
			End If

			For Each MyUserMeasureGroup In MyMeasureLevel.UserMeasureGroups
				If MyUserMeasureGroup.Measures.Count > 0 Then
					For Each MyInternalMeasure In MyUserMeasureGroup.Measures
						If MyInternalMeasure.UniqueName.Equals(MyUniqueName) AndAlso Not MyInternalMeasure.WithMemberExpression = "" Then
							mvarInternalMeasures.Add(MyInternalMeasure)
						End If
					Next
				End If
			Next

		Catch Exc As Exception

		End Try
	End Sub

	''' <summary>
	''' Maps the first parameter's operator to a spaced MDX comparison, e.g. OperatorMore gives "
	''' &gt; ". The negating operators and values with no Case, such as Order_CP or Like, give "".
	''' The function needs at least one parameter; both of its callers check that.
	''' </summary>
	Private Function GetParameterOperator(ByVal MyParserFunction As CPInnerFunction) As String
		Dim MyString As String = ""

		Select Case MyParserFunction.FunctionParameters.Item(0).ParameterOperator
			Case CPInnerFunctionOperator.OperatorDifferent
				MyString = MyString & " <> "

			Case CPInnerFunctionOperator.OperatorEqual
				MyString = MyString & " = "

			Case CPInnerFunctionOperator.OperatorLess
				MyString = MyString & " < "

			Case CPInnerFunctionOperator.OperatorLessOrEqual
				MyString = MyString & " <= "

			Case CPInnerFunctionOperator.OperatorMore
				MyString = MyString & " > "

			Case CPInnerFunctionOperator.OperatorMoreOrEqual
				MyString = MyString & " >= "

			Case CPInnerFunctionOperator.OperatorNone
				MyString = MyString & " none "

		End Select

		Return MyString
	End Function


	''' <summary>
	''' Returns MDX pieces joined by "|" so the caller can split them. The form is the opening
	''' keyword, "|(|", the caller's MyMdx, the arguments, and a closing "|)|". For example, Head
	''' with MyMdx "{X}" and count 5 gives "Head|(|{X},|5|)|".
	''' </summary>
	Public Function GetFunctionMdx(ByVal MyMdx As String) As String
		Dim MyExpression As String = ""
		Dim MyString As String, MyString2 As String
		Dim MyMember As String, MyMembers() As String

		' Remove and Isolate both open as Filter. Their condition is built in the Filter case
		' below.
		If Me.FunctionName.ToUpper = "Remove".ToUpper Then
			MyExpression = MyExpression & "Filter|(|"
		ElseIf Me.FunctionName.ToUpper = "Isolate".ToUpper Then
			MyExpression = MyExpression & "Filter|(|"
		ElseIf Me.FunctionName.ToUpper = "DDLevel".ToUpper Then
			' Every DDLevel path opens with Generate. The -888 value also rewrites the shared
			' parameter's ParameterValueExpression to "(+)", which later triggers the Hierarchize
			' wrap and stays set on the parameter after this call.
			If FunctionParameters.Count > 0 AndAlso FunctionParameters.Item(0) IsNot Nothing Then
				If FunctionParameters(0).ParameterValueNumeric = -8888 Then
					MyExpression = MyExpression & "Generate|(|"
				ElseIf FunctionParameters(0).ParameterValueNumeric = -888 Then
					FunctionParameters(0).ParameterValueExpression = "(+)"
					MyExpression = MyExpression & "Generate|(|"
				Else
					MyExpression = MyExpression & "Generate|(|"
				End If
			Else
				MyExpression = MyExpression & "Generate|(|"
			End If
		ElseIf Me.FunctionName.ToUpper = "DDMember".ToUpper Or Me.FunctionName.ToUpper = "DDSet".ToUpper Or Me.FunctionName.ToUpper = "DUMember".ToUpper Or Me.FunctionName.ToUpper = "DUSet".ToUpper Then
			MyExpression = MyExpression & Me.FunctionExpression & "|"

		ElseIf Me.FunctionName.ToUpper = "ParallelPeriods".ToUpper Then
			MyExpression = MyExpression & "Generate|(|"

		ElseIf Me.FunctionName.ToUpper = "Item".ToUpper Then
			' Item opens without a function name, and its own case below closes it and returns
			' early.
			MyExpression = MyExpression & "|(|"
		Else

			MyExpression = MyExpression & Me.FunctionName & "|(|"
		End If

		MyExpression = MyExpression & MyMdx

		Select Case Me.FunctionName
			' The number, or value expression, goes first, then the tuple, e.g.
			' "TopCount|(|{X},|10, |[Measures].[Amount]|)|".
			Case "TopCount", "TopPercent", "TopSum", "BottomCount", "BottomPercent", "BottomSum"
				If (Not Me.FunctionParameters Is Nothing AndAlso Me.FunctionParameters.Count > 0) Then
					MyExpression = MyExpression & ",|"

					If Me.FunctionParameters.Item(0).ParameterValueExpression = "" Then
						MyString = ""

						' The implicit number-to-string conversion follows the current culture, so
						' a decimal comma is replaced with a dot: 12.5 shown as "12,5" becomes
						' "12.5".
						MyString = Me.FunctionParameters.Item(0).ParameterValueNumeric

						MyString = Replace(MyString, ",", ".")
						MyExpression = MyExpression & MyString

					Else
						MyExpression = MyExpression & Me.FunctionParameters.Item(0).ParameterValueExpression
					End If

					MyExpression = MyExpression & ", |"

					MyExpression = MyExpression & Me.FunctionParameters.Item(0).ParameterTupleExpression
				End If

			Case "Head", "Tail"
				If (Not Me.FunctionParameters Is Nothing AndAlso Me.FunctionParameters.Count > 0) Then
					MyExpression = MyExpression & ",|"
					If Me.FunctionParameters.Item(0).ParameterValueExpression = "" Then
						' The number is appended with the culture's default formatting. The comma
						' replacement used for TopCount is not applied here.
						MyExpression = MyExpression & Me.FunctionParameters.Item(0).ParameterValueNumeric
					Else
						MyExpression = MyExpression & Me.FunctionParameters.Item(0).ParameterValueExpression
					End If
				End If

			Case "Item"
				If (Not Me.FunctionParameters Is Nothing AndAlso Me.FunctionParameters.Count > 0) Then
					' Item with MyMdx "{X}" and index 2 gives "|(|{X}).Item(2)|", with no "|)|"
					' added at the end.
					MyExpression = MyExpression & ").Item("
					If Me.FunctionParameters.Item(0).ParameterValueExpression = "" Then
						MyExpression = MyExpression & Me.FunctionParameters.Item(0).ParameterValueNumeric
					Else
						MyExpression = MyExpression & Me.FunctionParameters.Item(0).ParameterValueExpression
					End If
					MyExpression = MyExpression & ")|"
					Return MyExpression
				End If

			Case "Hierarchize"
				If (Not Me.FunctionParameters Is Nothing AndAlso Me.FunctionParameters.Count > 0) Then
					' With one parameter its own direction is read; with two, the second one's.
					' "DESC" becomes ", POST", and three or more parameters add nothing.
					Select Case Me.FunctionParameters.Count - 1
						Case 0
							If Me.FunctionParameters.Item(0).ParameterValueExpression = "DESC" Then
								MyExpression = MyExpression & ", POST"
							End If
						Case 1
							If Me.FunctionParameters.Item(1).ParameterValueExpression = "DESC" Then
								MyExpression = MyExpression & ", POST"
							End If
					End Select
				End If

			Case "Order"
				If (Not Me.FunctionParameters Is Nothing AndAlso Me.FunctionParameters.Count > 0) Then
					MyExpression = MyExpression & ", |"

					' The sort direction is copied raw from the first or second parameter; the
					' caption mapping to BASC is not applied. With three or more parameters no
					' direction is added.
					MyExpression = MyExpression & Me.FunctionParameters.Item(0).ParameterTupleExpression & "|"

					Select Case Me.FunctionParameters.Count - 1
						Case 0
							MyExpression = MyExpression & ", " & Me.FunctionParameters.Item(0).ParameterValueExpression
						Case 1
							MyExpression = MyExpression & ", " & Me.FunctionParameters.Item(1).ParameterValueExpression
					End Select
				End If

			Case "Filter", "Remove", "Isolate"
				If (Not Me.FunctionParameters Is Nothing AndAlso Me.FunctionParameters.Count > 0) Then
					MyExpression = MyExpression & ", |"
					' The three negating operators put the members expression and a line break,
					' and GetParameterOperator adds nothing for them. Other operators put the
					' tuple, then the operator and the value.
					If Me.FunctionParameters.Item(0).ParameterOperator = CPInnerFunctionOperator.OperatorNot Then
						MyExpression = MyExpression & Me.FunctionParameters.Item(0).ParameterMembersExpression & vbCrLf
						MyExpression = MyExpression & "|"
					ElseIf Me.FunctionParameters.Item(0).ParameterOperator = CPInnerFunctionOperator.OperatorNotIsEmpty Then
						MyExpression = MyExpression & Me.FunctionParameters.Item(0).ParameterMembersExpression & vbCrLf
						MyExpression = MyExpression & "|"
					ElseIf Me.FunctionParameters.Item(0).ParameterOperator = CPInnerFunctionOperator.OperatorNotNull Then
						MyExpression = MyExpression & Me.FunctionParameters.Item(0).ParameterMembersExpression & vbCrLf
						MyExpression = MyExpression & "|"
					Else
						MyExpression = MyExpression & Me.FunctionParameters.Item(0).ParameterTupleExpression
					End If

					MyExpression = MyExpression & GetParameterOperator(Me)

					If Me.FunctionParameters.Item(0).ParameterOperator = CPInnerFunctionOperator.OperatorNot _
						OrElse Me.FunctionParameters.Item(0).ParameterOperator = CPInnerFunctionOperator.OperatorNotIsEmpty _
						OrElse Me.FunctionParameters.Item(0).ParameterOperator = CPInnerFunctionOperator.OperatorNotNull Then
						'no adicionamos nada
					Else
						MyExpression = MyExpression & "|"
						If Me.FunctionParameters.Item(0).ParameterValueExpression = "" Then
							Dim MyString1 As String = ""

							MyString1 = ""
							' "R" with the invariant culture writes the double so it parses back
							' to the same value, with a dot decimal: 0.1 gives "0.1" whatever the
							' user's locale. With tuple "[Measures].[Amount]", OperatorMore and
							' 100, the result is "Filter|(|{X}, |[Measures].[Amount] > |100|)|".
							MyExpression = MyExpression & Me.FunctionParameters.Item(0).ParameterValueNumeric.ToString("R", System.Globalization.CultureInfo.InvariantCulture.NumberFormat)
						Else
							MyExpression = MyExpression & Me.FunctionParameters.Item(0).ParameterValueExpression
						End If
					End If
				End If
			Case "NonEmpty"
				If (Not Me.FunctionParameters Is Nothing AndAlso Me.FunctionParameters.Count > 0) Then
					MyExpression = MyExpression & ",|"
					MyExpression = MyExpression & Me.FunctionParameters.Item(0).ParameterTupleExpression_NonEmpty
				End If

			Case "ParallelPeriods"
				If (Not Me.FunctionParameters Is Nothing AndAlso Me.FunctionParameters.Count > 0) Then
					MyExpression = MyExpression & ",|"

					MyString = ""
					' Uses the text after the first "||": "a||b" gives "b". Without "||" the
					' second argument stays empty.
					MyMembers = Split(Me.FunctionParameters.Item(0).ParameterMembersExpression, "||")
					If MyMembers.Length > 1 Then
						MyString = MyMembers(1)
					End If

					MyExpression = MyExpression & MyString
				End If

			Case "DDLevel" 'para deducciones diferenciales de niveles
				If (Not Me.FunctionParameters Is Nothing AndAlso Me.FunctionParameters.Count > 0) Then
					MyExpression = MyExpression & ",|"
					Dim MyString1 As String = ""
					Dim sSplit() As String

					' Same "||" split as ParallelPeriods, but without "||" the whole members
					' expression is used.
					sSplit = Split(Me.FunctionParameters.Item(0).ParameterMembersExpression, "||")

					If sSplit.Length > 1 Then
						MyString1 = sSplit(1)

						MyExpression = MyExpression & MyString1
					Else
						MyExpression = MyExpression & Me.FunctionParameters.Item(0).ParameterMembersExpression
					End If

					' Wraps everything built so far, which already contains MyMdx, after a second
					' copy of MyMdx. With level L the result is "Hierarchize", "(", "{", MyMdx,
					' ",", then "Generate|(|MyMdx,|L)" and "}" on separate lines, ending with
					' "|)|" from the closing step.
					If Me.FunctionParameters.Item(0).ParameterValueExpression = "(+)" Then

						MyString = ""
						MyString = "Hierarchize" & vbCrLf & "(" & vbCrLf & "{" & vbCrLf & MyMdx & vbCrLf & "," & vbCrLf & MyExpression
						MyString = MyString & ")" & vbCrLf
						MyString = MyString & "}" & vbCrLf

						MyExpression = MyString
					End If
				End If
			Case "DDMember" 'para dededucciones diffrenciales de miembros
				If (Not Me.FunctionParameters Is Nothing AndAlso Me.FunctionParameters.Count > 0) Then
					MyExpression = MyExpression & ",|"
					MyExpression = MyExpression & Me.FunctionParameters.Item(0).ParameterMembersExpression
				End If
			Case "DDSet" 'para dededucciones diffrenciales de conjuntos
				If (Not Me.FunctionParameters Is Nothing AndAlso Me.FunctionParameters.Count > 0) Then
					MyExpression = MyExpression & ",|"
					MyExpression = MyExpression & Me.FunctionParameters.Item(0).ParameterMembersExpression
				End If

			Case "DUMember" 'para dededucciones diffrenciales de miembros
				If (Not Me.FunctionParameters Is Nothing AndAlso Me.FunctionParameters.Count > 0) Then
					MyExpression = MyExpression & ",|"
					MyExpression = MyExpression & Me.FunctionParameters.Item(0).ParameterMembersExpression
				End If
			Case "DUSet" 'para dededucciones diffrenciales de conjuntos
				If (Not Me.FunctionParameters Is Nothing AndAlso Me.FunctionParameters.Count > 0) Then
					MyExpression = MyExpression & ",|"
					MyExpression = MyExpression & Me.FunctionParameters.Item(0).ParameterMembersExpression
				End If
			Case "VisualTotals"
				If (Not Me.FunctionParameters Is Nothing AndAlso Me.FunctionParameters.Count > 0) Then
					MyExpression = MyExpression & ",|"
					' Adds the fixed quoted pattern "* ** VT" as the second argument; the
					' parameter values are not read.
					MyExpression = MyExpression & """* ** VT"""
				End If
		End Select

		' Every case except Item with parameters ends here, including names with no argument rule,
		' which give "Name|(|MyMdx|)|".
		MyExpression = MyExpression & "|)|"

		Return MyExpression
	End Function

	''' <summary>
	''' Builds the readable argument text that Caption places inside the parentheses. It mostly
	''' mirrors GetFunctionMdx without the pipes, but negating Filter, Remove and Isolate return a
	''' whole condition that starts with a line break.
	''' </summary>
	Private Function GetFunctionTemplate() As String
		Dim MyExpression As String = ""
		Dim MyParameters() As String, MyString As String, MyString2 As String
		Dim MyMemberString As String, MyMemberSplit() As String
		Dim MyTupleExpr() As String, MyTupleDimension() As String

		Select Case Me.FunctionName
			Case "TopCount", "TopPercent", "TopSum", "BottomCount", "BottomPercent", "BottomSum"
				If (Not Me.FunctionParameters Is Nothing AndAlso Me.FunctionParameters.Count > 0) Then
					If Me.FunctionParameters.Item(0).ParameterValueExpression = "" Then
						' Numbers are written in the current culture here, since this text is only
						' for display.
						MyExpression = MyExpression & Me.FunctionParameters.Item(0).ParameterValueNumeric
					Else
						MyExpression = MyExpression & Me.FunctionParameters.Item(0).ParameterValueExpression
					End If

					MyExpression = MyExpression & ", "

					MyExpression = MyExpression & Me.FunctionParameters.Item(0).ParameterTupleExpression
				End If

			Case "NonEmpty"
				If (Not Me.FunctionParameters Is Nothing AndAlso Me.FunctionParameters.Count > 0) Then
					MyExpression = MyExpression & ", "

					MyExpression = MyExpression & Me.FunctionParameters.Item(0).ParameterTupleExpression_NonEmpty
				End If

			Case "Head", "Tail"
				If (Not Me.FunctionParameters Is Nothing AndAlso Me.FunctionParameters.Count > 0) Then
					If Me.FunctionParameters.Item(0).ParameterValueExpression = "" Then
						MyExpression = MyExpression & Me.FunctionParameters.Item(0).ParameterValueNumeric
					Else
						MyExpression = MyExpression & Me.FunctionParameters.Item(0).ParameterValueExpression
					End If
				End If

			Case "Item"
				If (Not Me.FunctionParameters Is Nothing AndAlso Me.FunctionParameters.Count > 0) Then
					If Me.FunctionParameters.Item(0).ParameterValueExpression = "" Then
						MyExpression = MyExpression & Me.FunctionParameters.Item(0).ParameterValueNumeric
					Else
						MyExpression = MyExpression & Me.FunctionParameters.Item(0).ParameterValueExpression
					End If
				End If

			Case "Hierarchize"
				If (Not Me.FunctionParameters Is Nothing AndAlso Me.FunctionParameters.Count > 0) Then
					' Unlike GetFunctionMdx, Hierarchize shows POST only when the first
					' parameter's ParameterExpression is set.
					If Not Me.FunctionParameters.Item(0).ParameterExpression Is Nothing Then
						Select Case Me.FunctionParameters.Count - 1
							Case 0
								If Me.FunctionParameters.Item(0).ParameterValueExpression = "DESC" Then
									MyExpression = MyExpression & ", POST"
								End If
							Case 1
								If Me.FunctionParameters.Item(1).ParameterValueExpression = "DESC" Then
									MyExpression = MyExpression & ", POST"
								End If
						End Select
					End If
				End If

			Case "Order"
				If (Not Me.FunctionParameters Is Nothing AndAlso Me.FunctionParameters.Count > 0) Then
					If Not Me.FunctionParameters.Item(0).ParameterExpression = "" Then
						' An item name such as "OrderByABC - Sales" clears the sort expression, so
						' only the direction is shown, e.g. ", DESC".
						MyTupleDimension = Split(Me.FunctionItemName, " -")

						If Not MyTupleDimension(0) Is Nothing Then
							If MyTupleDimension(0) = "OrderByABC" Then
								MyExpression = ""
							Else
								MyExpression = MyExpression & ", " & Me.FunctionParameters.Item(0).ParameterExpression
							End If
						Else
							MyExpression = MyExpression & ", " & Me.FunctionParameters.Item(0).ParameterExpression
						End If

						Select Case Me.FunctionParameters.Count - 1
							Case 0
								' BDESC, DESC and ASC are kept, and any other value, including "",
								' is shown as BASC. The second parameter's value is read when
								' there are exactly two parameters.
								If Me.FunctionParameters.Item(0).ParameterValueExpression = "BDESC" Then
									MyExpression = MyExpression & ", BDESC"
								ElseIf Me.FunctionParameters.Item(0).ParameterValueExpression = "DESC" Then
									MyExpression = MyExpression & ", DESC"
								ElseIf Me.FunctionParameters.Item(0).ParameterValueExpression = "ASC" Then
									MyExpression = MyExpression & ", ASC"
								Else
									MyExpression = MyExpression & ", BASC"
								End If
							Case 1
								If Me.FunctionParameters.Item(1).ParameterValueExpression = "BDESC" Then
									MyExpression = MyExpression & ", BDESC"
								ElseIf Me.FunctionParameters.Item(1).ParameterValueExpression = "DESC" Then
									MyExpression = MyExpression & ", DESC"
								ElseIf Me.FunctionParameters.Item(1).ParameterValueExpression = "ASC" Then
									MyExpression = MyExpression & ", ASC"
								Else
									MyExpression = MyExpression & ", BASC"
								End If
						End Select
					End If
				End If

			Case "Filter", "Remove"
				If (Not Me.FunctionParameters Is Nothing AndAlso Me.FunctionParameters.Count > 0) Then
					MyExpression = ""
					MyExpression = MyExpression & ", "

					If Me.FunctionParameters.Item(0).ParameterOperator = CPInnerFunctionOperator.OperatorNot _
						Or Me.FunctionParameters.Item(0).ParameterOperator = CPInnerFunctionOperator.OperatorNotIsEmpty _
						Or Me.FunctionParameters.Item(0).ParameterOperator = CPInnerFunctionOperator.OperatorNotNull Then

						' OperatorNot joins the captions with " OR " and no function. NotIsEmpty
						' joins them with ", " inside IsEmpty, and NotNull does the same inside
						' null. With ParameterExpression "xCAPTIONSA|B", OperatorNot gives "NOT (A
						' OR B)" and NotIsEmpty gives "NOT IsEmpty(A, B)".
						Dim MyNot As String = " OR ", MyNot2 As String = "", MyNMembers As String, MyMembers() As String, MyAMembers As String = ""
						If Me.FunctionParameters.Item(0).ParameterOperator = CPInnerFunctionOperator.OperatorNotIsEmpty Or Me.FunctionParameters.Item(0).ParameterOperator = CPInnerFunctionOperator.OperatorNotNull Then
							MyNot = ", "
						End If
						If Me.FunctionParameters.Item(0).ParameterOperator = CPInnerFunctionOperator.OperatorNotIsEmpty Then
							MyNot2 = "IsEmpty"
						ElseIf Me.FunctionParameters.Item(0).ParameterOperator = CPInnerFunctionOperator.OperatorNotNull Then
							MyNot2 = "null"
						End If

						MyNMembers = Me.FunctionParameters.Item(0).ParameterMembersExpression

						MyAMembers = ""

						' The captions are the text after the first "CAPTIONS" in
						' ParameterExpression; without that marker the list is empty and shows as
						' "NOT (...)" around nothing.
						MyMembers = Split(Me.FunctionParameters.Item(0).ParameterExpression, "CAPTIONS")

						If MyMembers.Length > 1 Then
							MyAMembers = MyMembers(1)
						End If

						' Values above 77777770 show the raw members expression in parentheses,
						' with no NOT and no caption list.
						If Me.FunctionParameters.Item(0).ParameterValueNumeric > 77777770.0# Then
							MyAMembers = "(" & Me.FunctionParameters.Item(0).ParameterMembersExpression & ")"
						Else
							MyAMembers = "NOT " & MyNot2 & "(" & Replace(MyAMembers, "|", MyNot) & ")"
						End If

						' Drops the ", " set above and returns at once. Caption then shows
						' Filter(...) with this text and no MyName.
						MyExpression = vbCrLf & MyAMembers

						Return MyExpression

					Else
						' Any other operator shows tuple, operator and value, e.g. ",
						' [Measures].[Amount] > 100".
						MyExpression = MyExpression & Me.FunctionParameters.Item(0).ParameterTupleExpression
					End If

					MyExpression = MyExpression & GetParameterOperator(Me)

					If Me.FunctionParameters.Item(0).ParameterValueExpression = "" Then
						MyExpression = MyExpression & Me.FunctionParameters.Item(0).ParameterValueNumeric
					Else
						MyExpression = MyExpression & Me.FunctionParameters.Item(0).ParameterValueExpression
					End If
				End If

			Case "Isolate"
				If (Not Me.FunctionParameters Is Nothing AndAlso Me.FunctionParameters.Count > 0) Then
					MyExpression = ""
					MyExpression = MyExpression & ", "
					' Only OperatorNot takes the caption path, and it shows "(A OR B)" without
					' NOT. NotIsEmpty and NotNull fall through to the tuple path.
					If Me.FunctionParameters.Item(0).ParameterOperator = CPInnerFunctionOperator.OperatorNot Then
						Dim MyNFull As String = "", MyAFull As String = "", MyMembers() As String

						MyNFull = Me.FunctionParameters.Item(0).ParameterMembersExpression

						MyAFull = ""

						MyMembers = Split(Me.FunctionParameters.Item(0).ParameterExpression, "CAPTIONS")

						If MyMembers.Length > 1 Then
							MyAFull = MyMembers(1)
						End If

						If Me.FunctionParameters.Item(0).ParameterValueNumeric > 77777770.0# Then
							MyAFull = "(" & Me.FunctionParameters.Item(0).ParameterMembersExpression & ")"
						Else
							MyAFull = "(" & Replace(MyAFull, "|", " OR ") & ")"
						End If

						MyExpression = vbCrLf & MyAFull

						Return MyExpression

					Else
						MyExpression = MyExpression & Me.FunctionParameters.Item(0).ParameterTupleExpression
					End If

					MyExpression = MyExpression & GetParameterOperator(Me)

					If Me.FunctionParameters.Item(0).ParameterValueExpression = "" Then
						MyExpression = MyExpression & Me.FunctionParameters.Item(0).ParameterValueNumeric
					Else
						MyExpression = MyExpression & Me.FunctionParameters.Item(0).ParameterValueExpression
					End If
				End If

			Case "DDLevel" 'para deducciones diferenciales de niveles
				If (Not Me.FunctionParameters Is Nothing AndAlso Me.FunctionParameters.Count > 0) Then
					' Uses the text after "||" when present, removes line breaks, then takes the
					' part after "],[". For example, "Descendants([Time].[Year],[Month], SELF)"
					' gives "Month".
					MyString = Me.FunctionParameters.Item(0).ParameterMembersExpression
					If MyString.Contains("||") Then
						MyMemberSplit = Split(MyString, "||")
						If MyMemberSplit.Length > 1 Then
							MyString = MyMemberSplit(1)
						End If
					End If

					MyString = Replace(MyString, vbCrLf, "")

					MyParameters = Split(MyString, "],[")

					If MyParameters.Length > 1 Then
						MyString = MyParameters(1)
						MyString = Replace(MyString, ", SELF)", "")
						MyString = Replace(MyString, "[", "")
						MyString = Replace(MyString, "]", "")
					Else
						' Without "],[" only the wrapper and brackets are removed:
						' "Descendants([Time].[Month], SELF)" gives "Time.Month".
						MyString = Replace(MyString, "Descendants(", "")
						MyString = Replace(MyString, ", SELF)", "")
						MyString = Replace(MyString, "[", "")
						MyString = Replace(MyString, "]", "")
					End If

					MyExpression = MyExpression & MyString
				End If
			Case "DDMember", "DDSet", "DUMember", "DUSet"
				If (Not Me.FunctionParameters Is Nothing AndAlso Me.FunctionParameters.Count > 0) Then
					' The drill functions show the first parameter's ParameterExpression
					' unchanged.
					MyExpression = MyExpression & Me.FunctionParameters.Item(0).ParameterExpression
				End If
		End Select

		' Names with no Case here return "", so Caption shows just "Name(" plus MyName and ")".
		Return MyExpression
	End Function
#End Region

#Region "Inner Classes"
	''' <summary>
	''' Aliases share the numbers of the five base connectors, so any alias compares equal to its
	''' base value. Converting a value back to text may give any one of the names that share it.
	''' </summary>
	Public Enum CPInnerFunctionConnector
		ExpressionNone = 0
		ExpressionAnd = 1
		ExpressionOr = 2
		ExpressionAndNot = 3
		ExpressionOrNot = 4
		' Names the upper parts use for the same values.
		NONE_CP = ExpressionNone
		ConnectorNone = ExpressionNone
		' Names the solutions code uses for the same values.
		[DEFAULT] = ExpressionNone
		LogicalAnd = ExpressionAnd
		[And] = ExpressionAnd
		ConnectorAnd = ExpressionAnd
		INLINE_CONNECTOR_AND = ExpressionAnd
		LogicalOr = ExpressionOr
		ConnectorOr = ExpressionOr
		INLINE_CONNECTOR_OR = ExpressionOr
		AndNot = ExpressionAndNot
		ConnectorAndNot = ExpressionAndNot
		ConnectorOrNot = ExpressionOrNot
		' Connectors the solutions code sets that had no value here; each gets its own.
		LogicalXor = 5
		OperatorIncrement = 6
		OperatorDecrement = 7
		Sum = 8
		INLINE_CONNECTOR_UNION = 9
		INLINE_CONNECTOR_NOT_EQUAL = 10
		[XOR] = LogicalXor
		INLINE_CONNECTOR_XOR = LogicalXor
	End Enum

	''' <summary>
	''' Values 7 to 9 trigger the negating branches in the builders. Values with no Case in
	''' GetParameterOperator, such as 10 to 14, add no operator text.
	''' </summary>
	Public Enum CPInnerFunctionOperator
		OperatorNone = 0
		OperatorLess = 1
		OperatorLessOrEqual = 2
		OperatorEqual = 3
		OperatorMoreOrEqual = 4
		OperatorMore = 5
		OperatorDifferent = 6
		OperatorNot = 7
		OperatorNotIsEmpty = 8
		OperatorNotNull = 9
		' Names the upper parts use for the same values.
		NoOperator = OperatorNone
		ParserParameterOperatorNone = OperatorNone
		NotIsEmpty = OperatorNotIsEmpty
		NotNull = OperatorNotNull
		NOT_ = OperatorNot
		ParserParameterOperatorIsNot = OperatorNot
		MoreOrEqual = OperatorMoreOrEqual
		ParserParameterOperatorMoreOrEqualThan = OperatorMoreOrEqual
		More = OperatorMore
		ParserParameterOperatorMoreThan = OperatorMore
		LessOrEqual = OperatorLessOrEqual
		ParserParameterOperatorLessOrEqualThan = OperatorLessOrEqual
		Less = OperatorLess
		ParserParameterOperatorLessThan = OperatorLess
		Equal = OperatorEqual
		OperatorIs = OperatorEqual
		ParserParameterOperatorIs = OperatorEqual
		Different = OperatorDifferent
		' Ordering and removing, which the function selector sets and had no value here.
		Order_CP = 10
		REMOVE_CP = 11
		' Names the solutions code uses for the same values.
		_none = OperatorNone
		INLINE_OPERATOR_EQUAL = OperatorEqual
		NotEqual = OperatorDifferent
		OperatorNotEqual = OperatorDifferent
		INLINE_OPERATOR_NOTEQUAL = OperatorDifferent
		Smaller = OperatorLess
		INLINE_OPERATOR_LESS_THAN = OperatorLess
		SmallerEqual = OperatorLessOrEqual
		LessAndEqual = OperatorLessOrEqual
		INLINE_OPERATOR_LESS_THAN_OR_EQUAL = OperatorLessOrEqual
		Greater = OperatorMore
		OperatorGreater = OperatorMore
		INLINE_OPERATOR_GREATER_THAN = OperatorMore
		GreaterEqual = OperatorMoreOrEqual
		GreaterAndEqual = OperatorMoreOrEqual
		OperatorGreaterOrEqual = OperatorMoreOrEqual
		INLINE_OPERATOR_GREATER_THAN_OR_EQUAL = OperatorMoreOrEqual
		IsNotNullOrEmpty = OperatorNotIsEmpty
		' Operators the solutions code sets that had no value here; each gets its own.
		IsNullOrEmpty = 12
		Containing = 13
		[Like] = 14
		INLINE_OPERATOR_LIKE = [Like]
	End Enum

	''' <summary>
	''' Typed list of Measure objects. It is looked up by UniqueName with a linear, case-sensitive
	''' scan, and holds each unique name only once when filled through Add.
	''' </summary>
	Private Class InternalMeasures
		Inherits CollectionBase

		''' <summary>
		''' Deduplicates by UniqueName, case-sensitively. For an existing name, the index of the
		''' item already held is returned.
		''' </summary>
		Public Function Add(ByVal MyCategory As Measure) As Integer
			If Not CheckingExistingItem(MyCategory.UniqueName) Then
				Me.Insert(List.Count, MyCategory)
				Return List.Count - 1
			Else
				' Adding a second measure with an existing unique name leaves Count unchanged and
				' returns the index of the one already held.
				Return IndexOf(Me.Item(MyCategory.UniqueName))
			End If
		End Function

		''' <summary>
		''' Inserts without the unique-name check, so direct calls can put two measures with the
		''' same name in the list.
		''' </summary>
		Public Sub Insert(ByVal MyIndex As Integer, ByVal MyCategory As Measure)
			List.Insert(MyIndex, MyCategory)
		End Sub

		Default Public ReadOnly Property Item(ByVal Index As Integer) As Measure
			Get
				Return CType(List.Item(Index), Measure)
			End Get
		End Property

		''' <summary>
		''' Returns the first measure whose UniqueName equals the key exactly, or Nothing when the
		''' list is empty or nothing matches.
		''' </summary>
		Default Public ReadOnly Property Item(ByVal Mykey As String) As Measure
			Get
				Dim MyIndex As Integer
				Dim MyItem As Measure

				If Count <= 0 Then
					Return Nothing
				End If

				For MyIndex = 0 To Me.Count - 1

					MyItem = Me.Item(MyIndex)

					If MyItem.UniqueName.Equals(Mykey) Then
						Return MyItem
					End If
				Next
				Return Nothing
			End Get
		End Property

		''' <summary>
		''' Remove, Contains and IndexOf use the list's own equality test on the Measure object, not
		''' the UniqueName scan.
		''' </summary>
		Public Sub Remove(ByVal Category As Measure)
			List.Remove(Category)
		End Sub

		Public Function Contains(ByVal Category As Measure) As Boolean
			Return List.Contains(Category)
		End Function

		Public Function IndexOf(ByVal Category As Measure) As Integer
			Return List.IndexOf(Category)
		End Function

		''' <summary>
		''' Same linear scan as the string indexer, used by Add to decide whether to insert.
		''' </summary>
		Private Function CheckingExistingItem(ByVal Key As String) As Boolean
			Dim MyIndex As Integer
			Dim MyItem As Measure

			If Count <= 0 Then
				Return False
			End If

			For MyIndex = 0 To Me.Count - 1
				MyItem = Me.Item(MyIndex)

				If MyItem.UniqueName.Equals(Key) Then
					Return True
				End If
			Next
			Return False
		End Function
	End Class
#End Region
End Class
