Imports Microsoft.AnalysisServices.AdomdClient
Imports GarroTix.Connectors.MSOlap80.AdomdConstants

''' <summary>
''' Every search entry point is Shared and keeps no per-instance state. The only state is the shared
''' query-text field, so creating an instance matters only because the constructor resets that
''' field.
''' </summary>
Public Class LevelSearch

    ''' <summary>
    ''' Clears the shared query text twice, once through the backing field and once through the
    ''' property. Because the field is shared, constructing any instance wipes the text left by the
    ''' previous search for every caller in the process.
    ''' </summary>
    Public Sub New()
        mvarSearchMDXlevelSearch = ""
        SearchMDXlevelSearch = ""
    End Sub

    ''' <summary>
    ''' Retrieve a collection of members from a level based on the given search conditions
    ''' </summary>
    ''' <param name="SearchConditions">LevelSearchConditions object specfying the search parameters</param>
    ''' <param name="MatchCase">Boolean value specifying whether the search should be case sensitive</param>
    ''' <remarks>If a match case indicator is non-exact, the level members are compared to the search conditions
    ''' in an insensitive case manner - otherwise, the comparison is sensitive to any case dissimilarities between
    ''' level members and the search criteria supplied by the user.</remarks>
    Public Shared Function Search(ByRef SearchConditions As LevelSearchConditions, Optional ByVal MatchCase As Boolean = False) As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Members

        ' Builds one query of the form SELECT {} ON AXIS(0), TopCount(Filter(level.ALLMEMBERS,
        ' conditions), MaxCount) [DIMENSION PROPERTIES ...] ON AXIS(1) FROM [cube]. Each member on
        ' axis 1 is then mapped back to a Member attached to the first condition's start level.
        ' The function returns an empty Members when the conditions are not valid. It returns
        ' Nothing when anything in the main block throws, including a query that the server
        ' rejects.
        Dim i As Integer
        Dim j As Integer
        Dim k As Integer
        Dim cs As CellSet
        Dim SearchMDX As String
        Dim LevelName As String
        Dim FilterCondition2 As Boolean
        Dim intTopCount As Integer = 0
        ' VB6Tokens is filled only when the first condition carries several values joined by "||".
        ' These tokens then replace SearchValue in every Equals, BeginsWith, EndsWith and Contains
        ' condition of the loop below, not only in the first condition.
        Dim VB6Tokens() As String = Nothing
        Dim bolIsMultipleSearchValues As Boolean = False
        Dim intVB6ParseValuesLimit As Integer = 0
        Dim intVB6ParseValuesCount As Integer = 0
        Try
            ' Multi-value mode is decided from the first condition alone, and only when the
            ' collection is not flagged isMulitple. Example: the SearchValue "North||South||East"
            ' splits into three tokens, so intVB6ParseValuesLimit becomes 3. A value with no "||"
            ' yields one token and leaves single-value mode. Any exception in this block, such as
            ' one raised by an empty collection, is swallowed, and single-value mode stays in
            ' place.
            If Not SearchConditions.isMulitple AndAlso Not SearchConditions.Item(0) Is Nothing AndAlso Not String.IsNullOrEmpty(SearchConditions.Item(0).SearchValue) Then
                VB6Tokens = Split(SearchConditions.Item(0).SearchValue, "||")
                If VB6Tokens.Length > 1 Then
                    bolIsMultipleSearchValues = True
                    intVB6ParseValuesLimit = VB6Tokens.Length
                End If
            End If
        Catch ex As Exception
        End Try

        Dim CaseLeftDelim As String = ""
        Dim CaseRightDelim As String = ""
        ' When MatchCase is False, each side of a text comparison is wrapped in Lcase( ... ), so
        ' the server compares lowercase forms. When MatchCase is True both delimiters stay empty
        ' and the comparison is exact. Example: Equals on Name with the value "Oslo" becomes
        ' Lcase([H].CurrentMember.Name) = Lcase("Oslo"), with line breaks in between. The ordering
        ' comparisons and the member property conditions never use these delimiters.
        If Not MatchCase Then
            CaseLeftDelim = "Lcase (" & vbCrLf
            CaseRightDelim = vbCrLf & ")" & vbCrLf
        End If

        Try
            'Retrieve and set the start level
            Dim startLevel As Level = SearchConditions.Item(0).StartLevel

            ' The first condition's start level decides the cube, the level whose members are
            ' searched, and the level that every returned Member is attached to. Later conditions'
            ' start levels are read only by Contains. If Item(0) does not exist, or startLevel is
            ' Nothing when its members are first read, the exception lands in the outer Catch and
            ' the function returns Nothing.
            Dim members As New Members(startLevel, Nothing)
            ' Validation happens before any query text is built. Invalid input therefore never
            ' reaches the server, and the result is the empty collection just created rather than
            ' Nothing.
            If Not SearchConditions.IsValid Then
                Return members
            End If

            Dim mbr As Member
            Dim cm As Microsoft.AnalysisServices.AdomdClient.Member
            Dim mbrs As Microsoft.AnalysisServices.AdomdClient.MemberCollection
            Dim mbrpropsearchcond As MemberPropertySearchCondition
            Dim mbrprop As MemberProperty
            Dim mbrprop2 As Microsoft.AnalysisServices.AdomdClient.MemberProperty

            'Loop through the Level Search Conditions collection and determine the limit of maximum
            'number of members from the MaxCount values specified
            Dim MaxCount As Integer = 0
            ' The TopCount limit is the largest positive MaxCount across all conditions, not the
            ' first condition's value. Example: MaxCount values of 10, 0 and 25 give 25. Zero and
            ' negative values never raise the limit.
            For i = 0 To SearchConditions.Count - 1
                If SearchConditions.Item(i).MaxCount > 0 Then
                    If SearchConditions.Item(i).MaxCount > MaxCount Then
                        MaxCount = SearchConditions.Item(i).MaxCount
                    End If
                End If
            Next

            'If there was not an anyone with MaxCount or explicit value then
            'set MaxCount to be unlimited without Server Side Filter condition
            If MaxCount = 0 Then
                ' With no positive MaxCount, the limit becomes 2147483646, one below
                ' Integer.MaxValue. TopCount then passes through every member that the filter
                ' keeps.
                MaxCount = 2147483646
            End If

            FilterCondition2 = True
            ' FilterCondition2 stays True only if every condition is Unlimited. In that case no
            ' Filter( wrapper is opened here and no matching parenthesis is closed after the loop.
            ' Both writes must stay guarded by this same flag, or the parentheses no longer
            ' balance.
            For i = 0 To SearchConditions.Count - 1
                If SearchConditions.Item(i).ConditionType <> SearchConditionTypeEnum.Unlimited Then
                    FilterCondition2 = False
                    Exit For
                End If
            Next

            'Set the cube name
            SearchMDX = NormalizeOlapItemString(startLevel.Cube.Name)

            LevelName = ""
            ' LevelName accumulates the whole query text from here until execution. The line
            ' breaks between tokens only make the stored text readable, because MDX treats them as
            ' whitespace.
            LevelName = LevelName & "SELECT" & vbCrLf
            ' Axis 0 is an empty set, so the result holds no cell values. The members come back
            ' only as positions on axis 1, which is the only axis the mapping loop below reads.
            LevelName = LevelName & "{}" & vbCrLf & "ON AXIS(0)," & vbCrLf
            LevelName = LevelName & "TopCount" & vbCrLf
            LevelName = LevelName & "(" & vbCrLf
            If FilterCondition2 = False Then
                LevelName = LevelName & "Filter" & vbCrLf & "(" & vbCrLf
            End If
            ' ALLMEMBERS includes the level's calculated members as well as its regular ones. This
            ' set is the first argument of Filter, or of TopCount directly when no filter is
            ' written, and each condition below is appended after it.
            LevelName = LevelName & startLevel.UniqueName & ".ALLMEMBERS"
            ' bolConditionWritten separates the first emitted condition from later ones. The first
            ' one needs the comma that ends Filter's set argument, while later ones are chained
            ' onto the logical expression. Unlimited conditions are skipped entirely, so the first
            ' written condition need not be Item(0).
            Dim bolConditionWritten As Boolean = False
            For i = 0 To SearchConditions.Count - 1
                If SearchConditions.Item(i).ConditionType <> SearchConditionTypeEnum.Unlimited Then
                    ' The first written condition is separated from the member set by a
                    ' comma. Later conditions are always joined with AND, and their own
                    ' OperatorType is not read here.
                    If bolConditionWritten Then
                        LevelName = LevelName & " AND" & vbCrLf
                    Else
                        bolConditionWritten = True
                        LevelName = LevelName & "," & vbCrLf

                        'For first condition only return OperatorTypeEnum.Unlimited
                        Select Case SearchConditions.Item(i).OperatorType
                            ' For the first written condition, the operator word goes straight
                            ' after the comma. OperatorNone writes nothing, so the expression
                            ' starts with the condition itself. Any other operator word is placed
                            ' before the condition's opening parenthesis.
                            Case SearchOperatorTypeEnum.OperatorNone
                            Case SearchOperatorTypeEnum.OperatorAnd
                                LevelName = LevelName & " AND" & vbCrLf
                            Case SearchOperatorTypeEnum.OperatorOr
                                LevelName = LevelName & "OR" & vbCrLf
                            Case SearchOperatorTypeEnum.OperatorAndNot
                                LevelName = LevelName & "AND NOT" & vbCrLf
                            Case SearchOperatorTypeEnum.OperatorOrNot
                                LevelName = LevelName & "OR NOT" & vbCrLf
                        End Select
                    End If
                    ' Each written condition is wrapped in its own parentheses, opened here and
                    ' closed only after its member property conditions. Those property conditions
                    ' therefore join the expression inside the same group.
                    LevelName = LevelName & vbCrLf & "(" & vbCrLf
                    Select Case SearchConditions.Item(i).ConditionType

                        ' Single-value Equals compares the member property named by PropertyName,
                        ' which is appended unescaped after CurrentMember.; it must therefore
                        ' already be valid MDX at that position. Only the search value is escaped
                        ' and quoted.
                        Case SearchConditionTypeEnum.Equals
                            If Not bolIsMultipleSearchValues Then
                                LevelName = LevelName & CaseLeftDelim
                                LevelName = LevelName & startLevel.Heirarchy.UniqueName
                                LevelName = LevelName & ".CurrentMember."
                                LevelName = LevelName & SearchConditions.Item(i).PropertyName
                                LevelName = LevelName & CaseRightDelim
                                LevelName = LevelName & "="
                                LevelName = LevelName & CaseLeftDelim
                                ' Escaping happens before the surrounding quotes are added.
                                ' Example: the value 5" Disk is sent as "5"" Disk", so the literal
                                ' closes only at the final quote.
                                LevelName = LevelName & """" & EscapeMdxString(SearchConditions.Item(i).SearchValue) & """"
                                LevelName = LevelName & CaseRightDelim

                            Else
                                ' Multi-value Equals becomes one parenthesised OR chain, with one
                                ' comparison per token. Example: the tokens "a" and "b" with
                                ' MatchCase True give ( [H].CurrentMember.Name="a" OR
                                ' [H].CurrentMember.Name="b" ), so a member matches if its
                                ' property equals any token.
                                LevelName = LevelName & "(" & vbCrLf
                                For k = 0 To intVB6ParseValuesLimit - 1
                                    If k = 0 Then
                                        LevelName = LevelName & CaseLeftDelim
                                        LevelName = LevelName & startLevel.Heirarchy.UniqueName
                                        LevelName = LevelName & ".CurrentMember."
                                        LevelName = LevelName & SearchConditions.Item(i).PropertyName
                                        LevelName = LevelName & CaseRightDelim
                                        LevelName = LevelName & "=" & vbCrLf
                                        LevelName = LevelName & CaseLeftDelim
                                        LevelName = LevelName & """" & EscapeMdxString(VB6Tokens(k)) & """"
                                        LevelName = LevelName & CaseRightDelim & vbCrLf
                                    Else
                                        LevelName = LevelName & " OR " & vbCrLf
                                        LevelName = LevelName & CaseLeftDelim
                                        LevelName = LevelName & startLevel.Heirarchy.UniqueName
                                        LevelName = LevelName & ".CurrentMember."
                                        LevelName = LevelName & SearchConditions.Item(i).PropertyName
                                        LevelName = LevelName & CaseRightDelim
                                        LevelName = LevelName & "=" & vbCrLf
                                        LevelName = LevelName & CaseLeftDelim
                                        LevelName = LevelName & """" & EscapeMdxString(VB6Tokens(k)) & """"
                                        LevelName = LevelName & CaseRightDelim
                                    End If
                                Next
                                LevelName = LevelName & ")" & vbCrLf
                            End If

                        Case SearchConditionTypeEnum.BeginsWith
                            If Not bolIsMultipleSearchValues Then
                                ' BeginsWith cuts the property to the length of the search value
                                ' with Left and compares that prefix. Len is taken from the raw
                                ' value, whose length equals the literal's length once the server
                                ' reads each doubled quote as one character. Example: "Nor" gives
                                ' Left(prop, 3) = "Nor". With MatchCase False, both sides are
                                ' lowercased, so NORTH matches as well as Norway.
                                LevelName = LevelName & CaseLeftDelim
                                LevelName = LevelName & "Left" & vbCrLf
                                LevelName = LevelName & "(" & vbCrLf
                                LevelName = LevelName & startLevel.Heirarchy.UniqueName
                                LevelName = LevelName & ".CurrentMember."
                                LevelName = LevelName & SearchConditions.Item(i).PropertyName
                                LevelName = LevelName & ", " & vbCrLf
                                LevelName = LevelName & "" & Len(SearchConditions.Item(i).SearchValue).ToString & vbCrLf
                                LevelName = LevelName & ")" & vbCrLf
                                LevelName = LevelName & CaseRightDelim
                                LevelName = LevelName & "=" & vbCrLf
                                LevelName = LevelName & CaseLeftDelim
                                LevelName = LevelName & """" & EscapeMdxString(SearchConditions.Item(i).SearchValue) & """" & vbCrLf
                                LevelName = LevelName & CaseRightDelim
                            Else
                                ' Each token gets its own Left length, so tokens of different
                                ' lengths can be mixed in one search. Example: the tokens "No" and
                                ' "Swe" give Left(prop, 2) = "No" OR Left(prop, 3) = "Swe".
                                LevelName = LevelName & "(" & vbCrLf
                                For k = 0 To intVB6ParseValuesLimit - 1
                                    If k = 0 Then
                                        LevelName = LevelName & CaseLeftDelim
                                        LevelName = LevelName & "Left" & vbCrLf
                                        LevelName = LevelName & "(" & vbCrLf
                                        LevelName = LevelName & startLevel.Heirarchy.UniqueName
                                        LevelName = LevelName & ".CurrentMember."
                                        LevelName = LevelName & SearchConditions.Item(i).PropertyName
                                        LevelName = LevelName & ", " & vbCrLf
                                        LevelName = LevelName & "" & Len(VB6Tokens(k)).ToString & vbCrLf
                                        LevelName = LevelName & ")" & vbCrLf
                                        LevelName = LevelName & CaseRightDelim
                                        LevelName = LevelName & "=" & vbCrLf
                                        LevelName = LevelName & CaseLeftDelim
                                        LevelName = LevelName & """" & EscapeMdxString(VB6Tokens(k)) & """" & vbCrLf
                                        LevelName = LevelName & CaseRightDelim & vbCrLf
                                    Else
                                        LevelName = LevelName & " OR " & vbCrLf
                                        LevelName = LevelName & CaseLeftDelim
                                        LevelName = LevelName & "Left" & vbCrLf
                                        LevelName = LevelName & "(" & vbCrLf
                                        LevelName = LevelName & startLevel.Heirarchy.UniqueName
                                        LevelName = LevelName & ".CurrentMember."
                                        LevelName = LevelName & SearchConditions.Item(i).PropertyName
                                        LevelName = LevelName & ", " & vbCrLf
                                        LevelName = LevelName & "" & Len(VB6Tokens(k)).ToString & vbCrLf
                                        LevelName = LevelName & ")" & vbCrLf
                                        LevelName = LevelName & CaseRightDelim
                                        LevelName = LevelName & "=" & vbCrLf
                                        LevelName = LevelName & CaseLeftDelim
                                        LevelName = LevelName & """" & EscapeMdxString(VB6Tokens(k)) & """" & vbCrLf
                                        LevelName = LevelName & CaseRightDelim
                                    End If
                                Next
                                LevelName = LevelName & ")" & vbCrLf
                            End If

                        Case SearchConditionTypeEnum.EndsWith
                            If Not bolIsMultipleSearchValues Then
                                ' EndsWith mirrors BeginsWith, using Right to compare the last
                                ' Len(value) characters of the property. Example: "ville" gives
                                ' Right(prop, 5) = "ville".
                                LevelName = LevelName & CaseLeftDelim
                                LevelName = LevelName & "Right" & vbCrLf
                                LevelName = LevelName & "(" & vbCrLf
                                LevelName = LevelName & startLevel.Heirarchy.UniqueName
                                LevelName = LevelName & ".CurrentMember."
                                LevelName = LevelName & SearchConditions.Item(i).PropertyName
                                LevelName = LevelName & ", " & vbCrLf
                                LevelName = LevelName & "" & Len(SearchConditions.Item(i).SearchValue).ToString & vbCrLf
                                LevelName = LevelName & ")" & vbCrLf
                                LevelName = LevelName & CaseRightDelim
                                LevelName = LevelName & "=" & vbCrLf
                                LevelName = LevelName & CaseLeftDelim
                                LevelName = LevelName & """" & EscapeMdxString(SearchConditions.Item(i).SearchValue) & """" & vbCrLf
                                LevelName = LevelName & CaseRightDelim
                            Else
                                ' The token OR chain works as it does for BeginsWith. Each token
                                ' supplies both the Right length and the literal it is compared
                                ' with.
                                LevelName = LevelName & "(" & vbCrLf
                                For k = 0 To intVB6ParseValuesLimit - 1
                                    If k = 0 Then
                                        LevelName = LevelName & CaseLeftDelim
                                        LevelName = LevelName & "Right" & vbCrLf
                                        LevelName = LevelName & "(" & vbCrLf
                                        LevelName = LevelName & startLevel.Heirarchy.UniqueName
                                        LevelName = LevelName & ".CurrentMember."
                                        LevelName = LevelName & SearchConditions.Item(i).PropertyName
                                        LevelName = LevelName & ", " & vbCrLf
                                        LevelName = LevelName & "" & Len(VB6Tokens(k)).ToString & vbCrLf
                                        LevelName = LevelName & ")" & vbCrLf
                                        LevelName = LevelName & CaseRightDelim
                                        LevelName = LevelName & "=" & vbCrLf
                                        LevelName = LevelName & CaseLeftDelim
                                        LevelName = LevelName & """" & EscapeMdxString(VB6Tokens(k)) & """" & vbCrLf
                                        LevelName = LevelName & CaseRightDelim & vbCrLf
                                    Else
                                        LevelName = LevelName & " OR "
                                        LevelName = LevelName & CaseLeftDelim
                                        LevelName = LevelName & "Right" & vbCrLf
                                        LevelName = LevelName & "(" & vbCrLf
                                        LevelName = LevelName & startLevel.Heirarchy.UniqueName
                                        LevelName = LevelName & ".CurrentMember."
                                        LevelName = LevelName & SearchConditions.Item(i).PropertyName
                                        LevelName = LevelName & ", " & vbCrLf
                                        LevelName = LevelName & "" & Len(VB6Tokens(k)).ToString & vbCrLf
                                        LevelName = LevelName & ")" & vbCrLf
                                        LevelName = LevelName & CaseRightDelim
                                        LevelName = LevelName & "=" & vbCrLf
                                        LevelName = LevelName & CaseLeftDelim
                                        LevelName = LevelName & """" & EscapeMdxString(VB6Tokens(k)) & """" & vbCrLf
                                        LevelName = LevelName & CaseRightDelim
                                    End If
                                Next
                                LevelName = LevelName & ")" & vbCrLf
                            End If

                        Case SearchConditionTypeEnum.Contains
                            If Not bolIsMultipleSearchValues Then
                                ' Contains tests InStr(prop, value) > 0; InStr returns a 1-based
                                ' position and gives 0 only when the value is absent. Unlike the
                                ' other branches, it takes the hierarchy from this condition's own
                                ' StartLevel rather than from the first condition's, so each
                                ' Contains condition must carry a StartLevel. With MatchCase
                                ' False, both arguments are lowercased before the search.
                                LevelName = LevelName & "InStr" & vbCrLf & "(" & vbCrLf
                                LevelName = LevelName & CaseLeftDelim
                                LevelName = LevelName & SearchConditions.Item(i).StartLevel.Heirarchy.UniqueName
                                LevelName = LevelName & ".CurrentMember."
                                LevelName = LevelName & SearchConditions.Item(i).PropertyName
                                LevelName = LevelName & CaseRightDelim
                                LevelName = LevelName & ", " & vbCrLf
                                LevelName = LevelName & CaseLeftDelim
                                LevelName = LevelName & """" & EscapeMdxString(SearchConditions.Item(i).SearchValue) & """" & vbCrLf
                                LevelName = LevelName & CaseRightDelim
                                LevelName = LevelName & ")" & vbCrLf
                                LevelName = LevelName & "> 0" & vbCrLf
                            Else
                                ' Each token's InStr test gets an extra pair of parentheses, so
                                ' the group reads ((InStr(...) > 0) OR (InStr(...) > 0)). A member
                                ' matches if any token appears anywhere in the property.
                                LevelName = LevelName & "(" & vbCrLf
                                For k = 0 To intVB6ParseValuesLimit - 1
                                    If k = 0 Then
                                        LevelName = LevelName & "(" & vbCrLf
                                        LevelName = LevelName & "InStr" & vbCrLf & "(" & vbCrLf
                                        LevelName = LevelName & CaseLeftDelim
                                        LevelName = LevelName & SearchConditions.Item(i).StartLevel.Heirarchy.UniqueName
                                        LevelName = LevelName & ".CurrentMember."
                                        LevelName = LevelName & SearchConditions.Item(i).PropertyName
                                        LevelName = LevelName & CaseRightDelim
                                        LevelName = LevelName & ", " & vbCrLf
                                        LevelName = LevelName & CaseLeftDelim
                                        LevelName = LevelName & """" & EscapeMdxString(VB6Tokens(k)) & """" & vbCrLf
                                        LevelName = LevelName & CaseRightDelim
                                        LevelName = LevelName & ")" & vbCrLf
                                        LevelName = LevelName & "> 0" & vbCrLf
                                        LevelName = LevelName & ")" & vbCrLf
                                    Else
                                        LevelName = LevelName & " OR " & vbCrLf
                                        LevelName = LevelName & "(" & vbCrLf
                                        LevelName = LevelName & "InStr" & vbCrLf & "(" & vbCrLf
                                        LevelName = LevelName & CaseLeftDelim
                                        LevelName = LevelName & SearchConditions.Item(i).StartLevel.Heirarchy.UniqueName
                                        LevelName = LevelName & ".CurrentMember."
                                        LevelName = LevelName & SearchConditions.Item(i).PropertyName
                                        LevelName = LevelName & CaseRightDelim
                                        LevelName = LevelName & ", " & vbCrLf
                                        LevelName = LevelName & CaseLeftDelim
                                        LevelName = LevelName & """" & EscapeMdxString(VB6Tokens(k)) & """" & vbCrLf
                                        LevelName = LevelName & CaseRightDelim
                                        LevelName = LevelName & ")" & vbCrLf
                                        LevelName = LevelName & "> 0" & vbCrLf
                                        LevelName = LevelName & ")" & vbCrLf
                                    End If
                                Next
                                LevelName = LevelName & ")" & vbCrLf
                            End If

                        Case SearchConditionTypeEnum.Smaller
                            ' The ordering comparisons quote the search value as a string literal
                            ' and never apply Lcase. MatchCase has no effect on them, and the
                            ' server compares the property with text. They also ignore the
                            ' multi-value tokens, so a SearchValue containing "||" is sent as one
                            ' literal.
                            LevelName = LevelName & startLevel.Heirarchy.UniqueName
                            LevelName = LevelName & ".CurrentMember."
                            LevelName = LevelName & SearchConditions.Item(i).PropertyName
                            LevelName = LevelName & "<"
                            LevelName = LevelName & """" & EscapeMdxString(SearchConditions.Item(i).SearchValue) & """"

                        Case SearchConditionTypeEnum.SmallerOrEqual
                            LevelName = LevelName & startLevel.Heirarchy.UniqueName
                            LevelName = LevelName & ".CurrentMember."
                            LevelName = LevelName & SearchConditions.Item(i).PropertyName
                            LevelName = LevelName & "<="
                            LevelName = LevelName & """" & EscapeMdxString(SearchConditions.Item(i).SearchValue) & """"

                        ' Greater and GreaterOrEqual share one branch and differ only in the
                        ' operator chosen inline. As with every condition, the closing parenthesis
                        ' comes later, after any member property conditions.
                        Case SearchConditionTypeEnum.Greater, SearchConditionTypeEnum.GreaterOrEqual
                            LevelName = LevelName & startLevel.Heirarchy.UniqueName
                            LevelName = LevelName & ".CurrentMember."
                            LevelName = LevelName & SearchConditions.Item(i).PropertyName
                            LevelName = LevelName & If(SearchConditions.Item(i).ConditionType = SearchConditionTypeEnum.GreaterOrEqual, ">=", ">")
                            LevelName = LevelName & """" & EscapeMdxString(SearchConditions.Item(i).SearchValue) & """"

                    End Select

                End If

                'Generate MemberProperty Conditions
                'Go through each memberpropertycondition, if olaptype is member property
                If SearchConditions.Item(i).IncludesMemberProperties AndAlso SearchConditions.Item(i).IsValid Then
                    ' Member property conditions are appended only when the condition is valid and
                    ' flags IncludesMemberProperties. Each one is prefixed by its own operator
                    ' word, with OperatorNone treated as AND, so it joins the text written just
                    ' before it.
                    For j = 0 To SearchConditions.Item(i).MemberPropertyConditions.Count - 1

                        mbrpropsearchcond = SearchConditions.Item(i).MemberPropertyConditions.Item(j)

                        Select Case mbrpropsearchcond.OperatorType

                            Case SearchOperatorTypeEnum.OperatorNone, SearchOperatorTypeEnum.OperatorAnd
                                LevelName = LevelName & "AND" & vbCrLf
                            Case SearchOperatorTypeEnum.OperatorOr
                                LevelName = LevelName & "OR" & vbCrLf
                            Case SearchOperatorTypeEnum.OperatorAndNot
                                LevelName = LevelName & "AND NOT" & vbCrLf
                            Case SearchOperatorTypeEnum.OperatorOrNot
                                LevelName = LevelName & "OR NOT" & vbCrLf

                        End Select

                        ' Property conditions address the member property by name through
                        ' Properties("..."), escaping both the name and the value. Example: the
                        ' name Color with the value Red under Equals gives AND
                        ' [H].CurrentMember.Properties("Color")="Red". None of these comparisons
                        ' is wrapped in Lcase, so they stay exact whatever MatchCase says.
                        Select Case mbrpropsearchcond.ConditionType

                            Case SearchConditionTypeEnum.Equals
                                LevelName = LevelName & startLevel.Heirarchy.UniqueName
                                LevelName = LevelName & ".CurrentMember."
                                LevelName = LevelName & "Properties" & "("
                                LevelName = LevelName & """" & EscapeMdxString(mbrpropsearchcond.MemberPropertyName) & """" & ")"
                                LevelName = LevelName & "="
                                LevelName = LevelName & """" & EscapeMdxString(mbrpropsearchcond.SearchValue) & """" & vbCrLf

                            ' The BeginsWith, EndsWith and Contains forms repeat the Left, Right
                            ' and InStr patterns of the main conditions, applied to
                            ' Properties(name) instead of a direct member property. The Left and
                            ' Right length again comes from Len of the raw value.
                            Case SearchConditionTypeEnum.BeginsWith
                                LevelName = LevelName & "Left" & vbCrLf
                                LevelName = LevelName & "(" & vbCrLf
                                LevelName = LevelName & startLevel.Heirarchy.UniqueName
                                LevelName = LevelName & ".CurrentMember."
                                LevelName = LevelName & "Properties" & "("
                                LevelName = LevelName & """" & EscapeMdxString(mbrpropsearchcond.MemberPropertyName) & """" & ")"
                                LevelName = LevelName & ","
                                LevelName = LevelName & "" & Len(mbrpropsearchcond.SearchValue).ToString & vbCrLf
                                LevelName = LevelName & ")" & vbCrLf
                                LevelName = LevelName & "=" & vbCrLf
                                LevelName = LevelName & """" & EscapeMdxString(mbrpropsearchcond.SearchValue) & """" & vbCrLf

                            Case SearchConditionTypeEnum.EndsWith
                                LevelName = LevelName & "Right" & vbCrLf
                                LevelName = LevelName & "(" & vbCrLf
                                LevelName = LevelName & startLevel.Heirarchy.UniqueName
                                LevelName = LevelName & ".CurrentMember."
                                LevelName = LevelName & "Properties" & "("
                                LevelName = LevelName & """" & EscapeMdxString(mbrpropsearchcond.MemberPropertyName) & """" & ")"
                                LevelName = LevelName & ","
                                LevelName = LevelName & "" & Len(mbrpropsearchcond.SearchValue).ToString & vbCrLf
                                LevelName = LevelName & ")" & vbCrLf
                                LevelName = LevelName & "=" & vbCrLf
                                LevelName = LevelName & """" & EscapeMdxString(mbrpropsearchcond.SearchValue) & """" & vbCrLf

                            Case SearchConditionTypeEnum.Contains
                                LevelName = LevelName & "InStr" & vbCrLf
                                LevelName = LevelName & "(" & vbCrLf
                                LevelName = LevelName & startLevel.Heirarchy.UniqueName
                                LevelName = LevelName & ".CurrentMember."
                                LevelName = LevelName & "Properties" & "("
                                LevelName = LevelName & """" & EscapeMdxString(mbrpropsearchcond.MemberPropertyName) & """" & ")"
                                LevelName = LevelName & ","
                                ' SearchValue.ToString is called here, so a Nothing value raises
                                ' an exception, and the whole search ends in the outer Catch with
                                ' Nothing.
                                LevelName = LevelName & """" & EscapeMdxString(mbrpropsearchcond.SearchValue.ToString) & """" & vbCrLf
                                LevelName = LevelName & ")" & vbCrLf
                                LevelName = LevelName & "> 0" & vbCrLf

                            Case SearchConditionTypeEnum.Smaller
                                LevelName = LevelName & startLevel.Heirarchy.UniqueName
                                LevelName = LevelName & ".CurrentMember."
                                LevelName = LevelName & "Properties" & "("
                                LevelName = LevelName & """" & EscapeMdxString(mbrpropsearchcond.MemberPropertyName) & """" & ")"
                                LevelName = LevelName & "<"
                                LevelName = LevelName & """" & EscapeMdxString(mbrpropsearchcond.SearchValue) & """" & vbCrLf

                            Case SearchConditionTypeEnum.SmallerOrEqual
                                LevelName = LevelName & startLevel.Heirarchy.UniqueName
                                LevelName = LevelName & ".CurrentMember."
                                LevelName = LevelName & "Properties" & "("
                                LevelName = LevelName & """" & EscapeMdxString(mbrpropsearchcond.MemberPropertyName) & """" & ")"
                                LevelName = LevelName & "<="
                                LevelName = LevelName & """" & EscapeMdxString(mbrpropsearchcond.SearchValue) & """" & vbCrLf

                            Case SearchConditionTypeEnum.Greater, SearchConditionTypeEnum.GreaterOrEqual
                                LevelName = LevelName & startLevel.Heirarchy.UniqueName
                                LevelName = LevelName & ".CurrentMember."
                                LevelName = LevelName & "Properties" & "("
                                LevelName = LevelName & """" & EscapeMdxString(mbrpropsearchcond.MemberPropertyName) & """" & ")"
                                LevelName = LevelName & If(mbrpropsearchcond.ConditionType = SearchConditionTypeEnum.GreaterOrEqual, ">=", ">")
                                LevelName = LevelName & """" & EscapeMdxString(mbrpropsearchcond.SearchValue) & """" & vbCrLf

                        End Select

                    Next

                End If

                ' Closes the group that was opened before this condition's text. The same
                ' Unlimited test guards both the opening and the closing, which keeps the
                ' parentheses balanced.
                If SearchConditions.Item(i).ConditionType <> SearchConditionTypeEnum.Unlimited Then
                    LevelName = LevelName & vbCrLf & ")" & vbCrLf
                End If

            Next
            ' Closes Filter, and then TopCount receives its count. Example: two conditions with
            ' MaxCount 25 give TopCount(Filter(L.ALLMEMBERS, (c1) AND (c2)), 25).
            If FilterCondition2 = False Then
                LevelName = LevelName & ")" & vbCrLf
            End If
            LevelName = LevelName & "," & vbCrLf
            LevelName = LevelName & MaxCount.ToString & vbCrLf
            LevelName = LevelName & ")" & vbCrLf
            'get level properties
            If startLevel.LevelProperties.Count > 0 Then
                ' DIMENSION PROPERTIES is requested whenever the level defines properties, except
                ' for a lone condition without member properties. Example: the level [Geo].[City]
                ' with the properties Population and Area yields [Geo].[City].[Population],
                ' [Geo].[City].[Area]. The clause must come before ON AXIS(1), so that the server
                ' returns these values with each member for the mapping loop to copy.
                Dim DimensionPro As String = ""
                If SearchConditions.Count = 1 AndAlso SearchConditions.Item(0).IncludesMemberProperties = False Then
                    'Not Return level property
                Else
                    For i = 0 To startLevel.LevelProperties.Count - 1
                        If DimensionPro <> "" Then
                            DimensionPro = DimensionPro & "," & vbCrLf
                        End If
                        DimensionPro = DimensionPro & startLevel.UniqueName & ".[" & startLevel.LevelProperties(i).Name & "]"
                    Next
                End If
                If DimensionPro <> "" Then
                    LevelName = LevelName & "DIMENSION PROPERTIES" & vbCrLf
                    LevelName = LevelName & DimensionPro & vbCrLf
                End If
            End If

            LevelName = LevelName & "ON AXIS(1)" & vbCrLf
            LevelName = LevelName & "FROM" & vbCrLf
            LevelName = LevelName & SearchMDX & vbCrLf
            ' The query runs against the cube of the first condition's start level. The text is
            ' stored in the shared property only after execution returns, so a query that throws
            ' leaves the previous search's text in place.
            cs = ExecuteMDX(LevelName, SearchConditions)
            LevelSearch.SearchMDXlevelSearch = LevelName


            If Not cs Is Nothing Then

                Dim sStart As String = ""
                ' Axis 1 holds a set from a single hierarchy, so each position carries one member.
                ' The inner loop still walks every member of the position.
                For i = 0 To cs.Axes(1).Positions.Count - 1
                    mbrs = cs.Axes(1).Positions(i).Members
                    For j = 0 To mbrs.Count - 1
                        cm = mbrs.Item(j)
                        ' For the server type tested here, the member is built from the level
                        ' alone and given its unique name by hand. For any other server type, the
                        ' ADOMD.NET member is passed to the constructor. The assignments that
                        ' follow run for both branches.
                        If startLevel.ServerType = OlapServerType.ORACLE Then
                            'ADOMD.Net Bug, no UniqueName
                            mbr = New Member(startLevel)
                            mbr.UniqueName = cm.UniqueName
                        Else
                            mbr = New Member(startLevel, cm)
                        End If
                        mbr.OlapType = OlapType.Member
                        mbr.Name = cm.Name
                        mbr.UniqueName = cm.UniqueName
                        mbr.MemberCaption = cm.Caption
                        ' CInt converts the server's child count. A count above Integer.MaxValue
                        ' overflows, ends in the outer Catch, and makes the function return
                        ' Nothing.
                        mbr.MemberChildrenCardinality = CInt(cm.ChildCount)

                        ' The default member is found by comparing unique names as plain strings.
                        ' The hierarchy's DefaultMember must therefore use the same unique-name
                        ' form that the server returns.
                        If mbr.UniqueName = startLevel.Heirarchy.DefaultMember Then
                            mbr.MemberDefault = True
                        Else
                            mbr.MemberDefault = False
                        End If
                        'Set Measures Dim Attributes
                        If startLevel.LevelProperties.Count > 0 AndAlso cm.MemberProperties IsNot Nothing AndAlso cm.MemberProperties.Count > 0 AndAlso SearchConditions.Item(0).IncludesMemberProperties = True Then
                            ' Server property values are copied only when the first condition asks
                            ' for member properties and the returned property is one the start
                            ' level declares, matched by unique name. A Nothing value leaves the
                            ' new MemberProperty's Value unset.
                            For Each dimp As Microsoft.AnalysisServices.AdomdClient.MemberProperty In cm.MemberProperties
                                If startLevel.LevelProperties.ItemByUniqueName(dimp.UniqueName) IsNot Nothing Then
                                    mbrprop = New MemberProperty(mbr)
                                    mbrprop.Name = dimp.Name
                                    mbrprop.UniqueName = dimp.UniqueName
                                    If dimp.Value IsNot Nothing Then
                                        mbrprop.Value = dimp.Value
                                    End If
                                    mbr.AddCustomMemberProperty(mbrprop)
                                End If
                            Next
                        End If
                        ' The member is added whether or not it received any property values.
                        members.Add(mbr)
                    Next
                Next

            End If
            Return members

        Catch ex As Exception
            ' Every failure in building, running or reading the query ends here. The exception is
            ' discarded, so callers see only Nothing.
            Return Nothing
        End Try

    End Function


    ''' <summary>
    ''' Runs the same filter query as Search, but over a whole hierarchy instead of one level. The
    ''' set is ALLMEMBERS of the first condition's StartHeirarchy, the cube comes from that
    ''' hierarchy, and each returned member is attached to the level matching its depth. Unlike
    ''' Search, it does not check IsValid, never copies member property values, and works with a
    ''' Nothing StartLevel.
    ''' </summary>
    Public Shared Function SearchHeirarchy(ByRef SearchConditions As LevelSearchConditions, Optional ByVal MatchCase As Boolean = False) As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Members

        Dim i As Integer
        Dim FilterCondition As Boolean
        Dim j As Integer
        Dim k As Integer
        Dim l As Integer
        Dim cs As CellSet
        Dim SearchMDX As String
        Dim SearchHeirarchyName As String = ""
        Dim SearchLevel As String
        Dim MemberName As String
        Dim MemberPropertyName As String
        Dim intTopCount As Integer = 0
        Dim VB6Tokens() As String = Nothing
        Dim bolIsMultipleSearchValues As Boolean = False
        Dim intVB6ParseValuesLimit As Integer = 0
        Dim intVB6ParseValuesCount As Integer = 0
        Try
            ' Tokens are split from the first condition exactly as in Search, and an exception
            ' here is swallowed in the same way, leaving single-value mode.
            If Not SearchConditions.isMulitple AndAlso Not SearchConditions.Item(0) Is Nothing AndAlso Not String.IsNullOrEmpty(SearchConditions.Item(0).SearchValue) Then
                VB6Tokens = Split(SearchConditions.Item(0).SearchValue, "||")
                If VB6Tokens.Length > 1 Then
                    bolIsMultipleSearchValues = True
                    intVB6ParseValuesLimit = VB6Tokens.Length
                End If
            End If
        Catch ex As Exception
        End Try

        Dim CaseLeftDelim As String = ""
        Dim CaseRightDelim As String = ""
        ' MatchCase works as it does in Search. Lcase wraps only the Equals, BeginsWith, EndsWith
        ' and Contains comparisons.
        If Not MatchCase Then
            CaseLeftDelim = "Lcase (" & vbCrLf
            CaseRightDelim = vbCrLf & ")" & vbCrLf
        End If
        Dim HierarchyOnly As Boolean = False
        Try

            Dim sHeirarchy As String = ""
            ' startLevel is read only for the DIMENSION PROPERTIES clause and may be Nothing here.
            Dim startLevel As Level = SearchConditions.Item(0).StartLevel

            ' The result collection is built from the hierarchy. In every generated comparison
            ' except Contains, SearchHeirarchyName, the hierarchy's unique name, takes the place
            ' of the level's hierarchy.
            Dim members As New Members(SearchConditions.Item(0).StartHeirarchy)
            SearchHeirarchyName = SearchConditions.Item(0).StartHeirarchy.UniqueName

            'Loop through the Level Search Conditions collection and determine the limit of maximum
            'number of members from the MaxCount values specified
            Dim MaxCount As Integer = 0
            ' The count rules match Search. The largest positive MaxCount wins, and the limit
            ' falls back to 2147483646 when none is positive.
            For i = 0 To SearchConditions.Count - 1
                If SearchConditions.Item(i).MaxCount > 0 Then
                    If SearchConditions.Item(i).MaxCount > MaxCount Then
                        MaxCount = SearchConditions.Item(i).MaxCount
                    End If
                End If
            Next

            'If there was not an anyone with MaxCount or explicit value then
            'set MaxCount to be unlimited without Server Side Filter condition
            If MaxCount = 0 Then
                MaxCount = 2147483646
            End If

            FilterCondition = True
            For i = 0 To SearchConditions.Count - 1
                If SearchConditions.Item(i).ConditionType <> SearchConditionTypeEnum.Unlimited Then
                    FilterCondition = False
                    Exit For
                End If
            Next


            'Set the cube name
            SearchMDX = NormalizeOlapItemString(SearchConditions.Item(0).StartHeirarchy.Cube.Name)

            MemberName = ""
            MemberName = MemberName & "SELECT" & vbCrLf
            MemberName = MemberName & "{}" & vbCrLf & "ON AXIS(0)," & vbCrLf
            MemberName = MemberName & "TopCount" & vbCrLf
            MemberName = MemberName & "(" & vbCrLf

            ' The Filter wrapper and the closing parenthesis written after the loop are both tied
            ' to FilterCondition. FilterCondition is True only when every condition is Unlimited.
            If FilterCondition = False Then
                MemberName = MemberName & "Filter" & vbCrLf & "(" & vbCrLf
            End If
            ' ALLMEMBERS on a hierarchy spans members of every level, so the filter applies across
            ' all levels. MaxCount limits the total number of members returned, not the number per
            ' level.
            MemberName = MemberName & SearchHeirarchyName & ".ALLMEMBERS"
            Dim bolConditionWritten As Boolean = False

            For i = 0 To SearchConditions.Count - 1
                If SearchConditions.Item(i).ConditionType <> SearchConditionTypeEnum.Unlimited Then
                    If bolConditionWritten Then
                        MemberName = MemberName & " AND" & vbCrLf
                    Else
                        ' The first written condition opens Filter's second argument after a
                        ' comma. Later conditions are always joined with AND, whatever their
                        ' OperatorType, just as in Search.
                        bolConditionWritten = True
                        MemberName = MemberName & "," & vbCrLf

                        'For first condition only return OperatorTypeEnum.Unlimited
                        Select Case SearchConditions.Item(i).OperatorType
                            Case SearchOperatorTypeEnum.OperatorNone
                            Case SearchOperatorTypeEnum.OperatorAnd
                                MemberName = MemberName & "AND" & vbCrLf
                            Case SearchOperatorTypeEnum.OperatorOr
                                MemberName = MemberName & "OR" & vbCrLf
                            Case SearchOperatorTypeEnum.OperatorAndNot
                                MemberName = MemberName & "AND NOT" & vbCrLf
                            Case SearchOperatorTypeEnum.OperatorOrNot
                                MemberName = MemberName & "OR NOT" & vbCrLf
                        End Select
                    End If



                    MemberName = MemberName & vbCrLf & "(" & vbCrLf
                    Select Case SearchConditions.Item(i).ConditionType

                        ' The text conditions build the same Equals, Left, Right and InStr forms
                        ' as Search, with the hierarchy name in place of the level's hierarchy.
                        ' Example: BeginsWith "Q1" with MatchCase False gives
                        ' Lcase(Left([Time].CurrentMember.Name, 2)) = Lcase("Q1").
                        Case SearchConditionTypeEnum.Equals
                            If Not bolIsMultipleSearchValues Then
                                MemberName = MemberName & CaseLeftDelim
                                MemberName = MemberName & SearchHeirarchyName
                                MemberName = MemberName & ".CurrentMember."
                                MemberName = MemberName & SearchConditions.Item(i).PropertyName
                                MemberName = MemberName & CaseRightDelim
                                MemberName = MemberName & "="
                                MemberName = MemberName & CaseLeftDelim
                                MemberName = MemberName & """" & EscapeMdxString(SearchConditions.Item(i).SearchValue) & """"
                                MemberName = MemberName & CaseRightDelim
                            Else
                                MemberName = MemberName & "(" & vbCrLf
                                For k = 0 To intVB6ParseValuesLimit - 1
                                    If k = 0 Then
                                        MemberName = MemberName & CaseLeftDelim
                                        MemberName = MemberName & SearchHeirarchyName
                                        MemberName = MemberName & ".CurrentMember."
                                        MemberName = MemberName & SearchConditions.Item(i).PropertyName
                                        MemberName = MemberName & CaseRightDelim
                                        MemberName = MemberName & "=" & vbCrLf
                                        MemberName = MemberName & CaseLeftDelim
                                        MemberName = MemberName & """" & EscapeMdxString(VB6Tokens(k)) & """"
                                        MemberName = MemberName & CaseRightDelim & vbCrLf
                                    Else
                                        MemberName = MemberName & " OR " & vbCrLf
                                        MemberName = MemberName & CaseLeftDelim
                                        MemberName = MemberName & SearchHeirarchyName
                                        MemberName = MemberName & ".CurrentMember."
                                        MemberName = MemberName & SearchConditions.Item(i).PropertyName
                                        MemberName = MemberName & CaseRightDelim
                                        MemberName = MemberName & "=" & vbCrLf
                                        MemberName = MemberName & CaseLeftDelim
                                        MemberName = MemberName & """" & EscapeMdxString(VB6Tokens(k)) & """"
                                        MemberName = MemberName & CaseRightDelim
                                    End If
                                Next
                                MemberName = MemberName & ")" & vbCrLf
                            End If

                        Case SearchConditionTypeEnum.BeginsWith
                            If Not bolIsMultipleSearchValues Then
                                MemberName = MemberName & CaseLeftDelim
                                MemberName = MemberName & "Left" & vbCrLf
                                MemberName = MemberName & "(" & vbCrLf
                                MemberName = MemberName & SearchHeirarchyName
                                MemberName = MemberName & ".CurrentMember."
                                MemberName = MemberName & SearchConditions.Item(i).PropertyName
                                MemberName = MemberName & ", " & vbCrLf
                                MemberName = MemberName & "" & Len(SearchConditions.Item(i).SearchValue).ToString & vbCrLf
                                MemberName = MemberName & ")" & vbCrLf
                                MemberName = MemberName & CaseRightDelim
                                MemberName = MemberName & "=" & vbCrLf
                                MemberName = MemberName & CaseLeftDelim
                                MemberName = MemberName & """" & EscapeMdxString(SearchConditions.Item(i).SearchValue) & """" & vbCrLf
                                MemberName = MemberName & CaseRightDelim
                            Else
                                MemberName = MemberName & "(" & vbCrLf
                                For k = 0 To intVB6ParseValuesLimit - 1
                                    If k = 0 Then
                                        MemberName = MemberName & CaseLeftDelim
                                        MemberName = MemberName & "Left" & vbCrLf
                                        MemberName = MemberName & "(" & vbCrLf
                                        MemberName = MemberName & SearchHeirarchyName
                                        MemberName = MemberName & ".CurrentMember."
                                        MemberName = MemberName & SearchConditions.Item(i).PropertyName
                                        MemberName = MemberName & ", " & vbCrLf
                                        MemberName = MemberName & "" & Len(VB6Tokens(k)).ToString & vbCrLf
                                        MemberName = MemberName & ")" & vbCrLf
                                        MemberName = MemberName & CaseRightDelim
                                        MemberName = MemberName & "=" & vbCrLf
                                        MemberName = MemberName & CaseLeftDelim
                                        MemberName = MemberName & """" & EscapeMdxString(VB6Tokens(k)) & """" & vbCrLf
                                        MemberName = MemberName & CaseRightDelim & vbCrLf
                                    Else
                                        MemberName = MemberName & " OR " & vbCrLf
                                        MemberName = MemberName & CaseLeftDelim
                                        MemberName = MemberName & "Left" & vbCrLf
                                        MemberName = MemberName & "(" & vbCrLf
                                        MemberName = MemberName & SearchHeirarchyName
                                        MemberName = MemberName & ".CurrentMember."
                                        MemberName = MemberName & SearchConditions.Item(i).PropertyName
                                        MemberName = MemberName & ", " & vbCrLf
                                        MemberName = MemberName & "" & Len(VB6Tokens(k)).ToString & vbCrLf
                                        MemberName = MemberName & ")" & vbCrLf
                                        MemberName = MemberName & CaseRightDelim
                                        MemberName = MemberName & "=" & vbCrLf
                                        MemberName = MemberName & CaseLeftDelim
                                        MemberName = MemberName & """" & EscapeMdxString(VB6Tokens(k)) & """" & vbCrLf
                                        MemberName = MemberName & CaseRightDelim
                                    End If
                                Next
                                MemberName = MemberName & ")" & vbCrLf
                            End If

                        Case SearchConditionTypeEnum.EndsWith
                            If Not bolIsMultipleSearchValues Then
                                MemberName = MemberName & CaseLeftDelim
                                MemberName = MemberName & "Right" & vbCrLf
                                MemberName = MemberName & "(" & vbCrLf
                                MemberName = MemberName & SearchHeirarchyName
                                MemberName = MemberName & ".CurrentMember."
                                MemberName = MemberName & SearchConditions.Item(i).PropertyName
                                MemberName = MemberName & ", " & vbCrLf
                                MemberName = MemberName & "" & Len(SearchConditions.Item(i).SearchValue).ToString & vbCrLf
                                MemberName = MemberName & ")" & vbCrLf
                                MemberName = MemberName & CaseRightDelim
                                MemberName = MemberName & "=" & vbCrLf
                                MemberName = MemberName & CaseLeftDelim
                                MemberName = MemberName & """" & EscapeMdxString(SearchConditions.Item(i).SearchValue) & """" & vbCrLf
                                MemberName = MemberName & CaseRightDelim
                            Else
                                MemberName = MemberName & "(" & vbCrLf
                                For k = 0 To intVB6ParseValuesLimit - 1
                                    If k = 0 Then
                                        MemberName = MemberName & CaseLeftDelim
                                        MemberName = MemberName & "Right" & vbCrLf
                                        MemberName = MemberName & "(" & vbCrLf
                                        MemberName = MemberName & SearchHeirarchyName
                                        MemberName = MemberName & ".CurrentMember."
                                        MemberName = MemberName & SearchConditions.Item(i).PropertyName
                                        MemberName = MemberName & ", " & vbCrLf
                                        MemberName = MemberName & "" & Len(VB6Tokens(k)).ToString & vbCrLf
                                        MemberName = MemberName & ")" & vbCrLf
                                        MemberName = MemberName & CaseRightDelim
                                        MemberName = MemberName & "=" & vbCrLf
                                        MemberName = MemberName & CaseLeftDelim
                                        MemberName = MemberName & """" & EscapeMdxString(VB6Tokens(k)) & """" & vbCrLf
                                        MemberName = MemberName & CaseRightDelim & vbCrLf
                                    Else
                                        MemberName = MemberName & " OR "
                                        MemberName = MemberName & CaseLeftDelim
                                        MemberName = MemberName & "Right" & vbCrLf
                                        MemberName = MemberName & "(" & vbCrLf
                                        MemberName = MemberName & SearchHeirarchyName
                                        MemberName = MemberName & ".CurrentMember."
                                        MemberName = MemberName & SearchConditions.Item(i).PropertyName
                                        MemberName = MemberName & ", " & vbCrLf
                                        MemberName = MemberName & "" & Len(VB6Tokens(k)).ToString & vbCrLf
                                        MemberName = MemberName & ")" & vbCrLf
                                        MemberName = MemberName & CaseRightDelim
                                        MemberName = MemberName & "=" & vbCrLf
                                        MemberName = MemberName & CaseLeftDelim
                                        MemberName = MemberName & """" & EscapeMdxString(VB6Tokens(k)) & """" & vbCrLf
                                        MemberName = MemberName & CaseRightDelim
                                    End If
                                Next
                                MemberName = MemberName & ")" & vbCrLf
                            End If

                        Case SearchConditionTypeEnum.Contains
                            If Not bolIsMultipleSearchValues Then
                                MemberName = MemberName & "InStr" & vbCrLf & "(" & vbCrLf
                                MemberName = MemberName & CaseLeftDelim
                                ' Contains takes the hierarchy from this condition's StartLevel
                                ' when it is set, and otherwise from its StartHeirarchy. Any
                                ' exception while the property reference is written is caught
                                ' here, and the text built so far is kept.
                                Try
                                    If SearchConditions.Item(i).StartLevel Is Nothing Then
                                        MemberName = MemberName & SearchConditions.Item(i).StartHeirarchy.UniqueName
                                    Else
                                        MemberName = MemberName & SearchConditions.Item(i).StartLevel.Heirarchy.UniqueName
                                    End If
                                    MemberName = MemberName & ".CurrentMember."
                                    MemberName = MemberName & SearchConditions.Item(i).PropertyName
                                    MemberName = MemberName & CaseRightDelim
                                Catch ex As Exception
                                End Try
                                MemberName = MemberName & ", " & vbCrLf
                                MemberName = MemberName & CaseLeftDelim
                                MemberName = MemberName & """" & EscapeMdxString(SearchConditions.Item(i).SearchValue) & """" & vbCrLf
                                MemberName = MemberName & CaseRightDelim
                                MemberName = MemberName & ")" & vbCrLf
                                MemberName = MemberName & "> 0" & vbCrLf
                            Else
                                MemberName = MemberName & "(" & vbCrLf
                                For k = 0 To intVB6ParseValuesLimit - 1
                                    If k = 0 Then
                                        MemberName = MemberName & "(" & vbCrLf
                                        MemberName = MemberName & "InStr" & vbCrLf & "(" & vbCrLf
                                        MemberName = MemberName & CaseLeftDelim
                                        ' The multi-value path makes the same choice between
                                        ' StartLevel and StartHeirarchy for each token, without a
                                        ' surrounding Try.
                                        If SearchConditions.Item(i).StartLevel Is Nothing Then
                                            MemberName = MemberName & SearchConditions.Item(i).StartHeirarchy.UniqueName
                                        Else
                                            MemberName = MemberName & SearchConditions.Item(i).StartLevel.Heirarchy.UniqueName
                                        End If
                                        MemberName = MemberName & ".CurrentMember."
                                        MemberName = MemberName & SearchConditions.Item(i).PropertyName
                                        MemberName = MemberName & CaseRightDelim
                                        MemberName = MemberName & ", " & vbCrLf
                                        MemberName = MemberName & CaseLeftDelim
                                        MemberName = MemberName & """" & EscapeMdxString(VB6Tokens(k)) & """" & vbCrLf
                                        MemberName = MemberName & CaseRightDelim
                                        MemberName = MemberName & ")" & vbCrLf
                                        MemberName = MemberName & "> 0" & vbCrLf
                                        MemberName = MemberName & ")" & vbCrLf
                                    Else
                                        MemberName = MemberName & " OR " & vbCrLf
                                        MemberName = MemberName & "(" & vbCrLf
                                        MemberName = MemberName & "InStr" & vbCrLf & "(" & vbCrLf
                                        MemberName = MemberName & CaseLeftDelim
                                        If SearchConditions.Item(i).StartLevel Is Nothing Then
                                            MemberName = MemberName & SearchConditions.Item(i).StartHeirarchy.UniqueName
                                        Else
                                            MemberName = MemberName & SearchConditions.Item(i).StartLevel.Heirarchy.UniqueName
                                        End If

                                        MemberName = MemberName & ".CurrentMember."
                                        MemberName = MemberName & SearchConditions.Item(i).PropertyName
                                        MemberName = MemberName & CaseRightDelim
                                        MemberName = MemberName & ", " & vbCrLf
                                        MemberName = MemberName & CaseLeftDelim
                                        MemberName = MemberName & """" & EscapeMdxString(VB6Tokens(k)) & """" & vbCrLf
                                        MemberName = MemberName & CaseRightDelim
                                        MemberName = MemberName & ")" & vbCrLf
                                        MemberName = MemberName & "> 0" & vbCrLf
                                        MemberName = MemberName & ")" & vbCrLf
                                    End If
                                Next
                                MemberName = MemberName & ")" & vbCrLf
                            End If

                        ' The ordering comparisons again ignore MatchCase and the tokens, and
                        ' compare the property against a quoted string literal.
                        Case SearchConditionTypeEnum.Smaller
                            MemberName = MemberName & SearchHeirarchyName
                            MemberName = MemberName & ".CurrentMember."
                            MemberName = MemberName & SearchConditions.Item(i).PropertyName
                            MemberName = MemberName & "<"
                            MemberName = MemberName & """" & EscapeMdxString(SearchConditions.Item(i).SearchValue) & """"

                        Case SearchConditionTypeEnum.SmallerOrEqual
                            MemberName = MemberName & SearchHeirarchyName
                            MemberName = MemberName & ".CurrentMember."
                            MemberName = MemberName & SearchConditions.Item(i).PropertyName
                            MemberName = MemberName & "<="
                            MemberName = MemberName & """" & EscapeMdxString(SearchConditions.Item(i).SearchValue) & """"

                        Case SearchConditionTypeEnum.Greater, SearchConditionTypeEnum.GreaterOrEqual
                            MemberName = MemberName & SearchHeirarchyName
                            MemberName = MemberName & ".CurrentMember."
                            MemberName = MemberName & SearchConditions.Item(i).PropertyName
                            MemberName = MemberName & If(SearchConditions.Item(i).ConditionType = SearchConditionTypeEnum.GreaterOrEqual, ">=", ">")
                            MemberName = MemberName & """" & EscapeMdxString(SearchConditions.Item(i).SearchValue) & """"
                    End Select
                End If

                'Generate MemberProperty Conditions
                'Go through each memberpropertycondition, if olaptype is member property
                If SearchConditions.Item(i).IncludesMemberProperties AndAlso SearchConditions.Item(i).IsValid Then
                    ' Member property conditions are read through With but otherwise match Search.
                    ' Each one gets its operator word, with OperatorNone meaning AND, and its
                    ' property is addressed by escaped name through Properties(...).
                    For j = 0 To SearchConditions.Item(i).MemberPropertyConditions.Count - 1
                        With SearchConditions.Item(i).MemberPropertyConditions.Item(j)

                            Select Case .OperatorType

                                Case SearchOperatorTypeEnum.OperatorNone, SearchOperatorTypeEnum.OperatorAnd
                                    MemberName = MemberName & "AND" & vbCrLf
                                Case SearchOperatorTypeEnum.OperatorOr
                                    MemberName = MemberName & "OR" & vbCrLf
                                Case SearchOperatorTypeEnum.OperatorAndNot
                                    MemberName = MemberName & "AND NOT" & vbCrLf
                                Case SearchOperatorTypeEnum.OperatorOrNot
                                    MemberName = MemberName & "OR NOT" & vbCrLf

                            End Select

                            Select Case .ConditionType

                                Case SearchConditionTypeEnum.Equals
                                    MemberName = MemberName & SearchHeirarchyName
                                    MemberName = MemberName & ".CurrentMember."
                                    MemberName = MemberName & "Properties" & "("
                                    MemberName = MemberName & """" & EscapeMdxString(.MemberPropertyName) & """"
                                    MemberName = MemberName & ")"
                                    MemberName = MemberName & "="
                                    MemberName = MemberName & """" & EscapeMdxString(.SearchValue) & """" & vbCrLf

                                Case SearchConditionTypeEnum.BeginsWith
                                    MemberName = MemberName & "Left" & vbCrLf
                                    MemberName = MemberName & "(" & vbCrLf
                                    MemberName = MemberName & SearchHeirarchyName
                                    MemberName = MemberName & ".CurrentMember."
                                    MemberName = MemberName & "Properties" & "("
                                    MemberName = MemberName & """" & EscapeMdxString(.MemberPropertyName) & """"
                                    MemberName = MemberName & ")"
                                    MemberName = MemberName & ","
                                    MemberName = MemberName & "" & Len(.SearchValue).ToString & vbCrLf
                                    MemberName = MemberName & ")" & vbCrLf
                                    MemberName = MemberName & "=" & vbCrLf
                                    MemberName = MemberName & """" & EscapeMdxString(.SearchValue) & """" & vbCrLf

                                Case SearchConditionTypeEnum.EndsWith
                                    MemberName = MemberName & "Right" & vbCrLf
                                    MemberName = MemberName & "(" & vbCrLf
                                    MemberName = MemberName & SearchHeirarchyName
                                    MemberName = MemberName & ".CurrentMember."
                                    MemberName = MemberName & "Properties" & "("
                                    MemberName = MemberName & """" & EscapeMdxString(.MemberPropertyName) & """"
                                    MemberName = MemberName & ")"
                                    MemberName = MemberName & ","
                                    MemberName = MemberName & "" & Len(.SearchValue).ToString & vbCrLf
                                    MemberName = MemberName & ")" & vbCrLf
                                    MemberName = MemberName & "=" & vbCrLf
                                    MemberName = MemberName & """" & EscapeMdxString(.SearchValue) & """" & vbCrLf


                                Case SearchConditionTypeEnum.Contains
                                    MemberName = MemberName & "InStr" & vbCrLf
                                    MemberName = MemberName & "(" & vbCrLf
                                    MemberName = MemberName & SearchHeirarchyName
                                    MemberName = MemberName & ".CurrentMember."
                                    MemberName = MemberName & "Properties" & "("
                                    MemberName = MemberName & """" & EscapeMdxString(.MemberPropertyName) & """"
                                    MemberName = MemberName & ")"
                                    MemberName = MemberName & ","
                                    MemberName = MemberName & """" & EscapeMdxString(.SearchValue.ToString) & """" & vbCrLf
                                    MemberName = MemberName & ")" & vbCrLf
                                    MemberName = MemberName & "> 0" & vbCrLf

                                Case SearchConditionTypeEnum.Smaller
                                    MemberName = MemberName & SearchHeirarchyName
                                    MemberName = MemberName & ".CurrentMember."
                                    MemberName = MemberName & "Properties" & "("
                                    MemberName = MemberName & """" & EscapeMdxString(.MemberPropertyName) & """"
                                    MemberName = MemberName & ")"
                                    MemberName = MemberName & "<"
                                    MemberName = MemberName & """" & EscapeMdxString(.SearchValue) & """" & vbCrLf

                                Case SearchConditionTypeEnum.SmallerOrEqual
                                    MemberName = MemberName & SearchHeirarchyName
                                    MemberName = MemberName & ".CurrentMember."
                                    MemberName = MemberName & "Properties" & "("
                                    MemberName = MemberName & """" & EscapeMdxString(.MemberPropertyName) & """"
                                    MemberName = MemberName & ")"
                                    MemberName = MemberName & "<="
                                    MemberName = MemberName & """" & EscapeMdxString(.SearchValue) & """" & vbCrLf

                                Case SearchConditionTypeEnum.Greater, SearchConditionTypeEnum.GreaterOrEqual
                                    MemberName = MemberName & SearchHeirarchyName
                                    MemberName = MemberName & ".CurrentMember."
                                    MemberName = MemberName & "Properties" & "("
                                    MemberName = MemberName & """" & EscapeMdxString(.MemberPropertyName) & """"
                                    MemberName = MemberName & ")"
                                    MemberName = MemberName & If(.ConditionType = SearchConditionTypeEnum.GreaterOrEqual, ">=", ">")
                                    MemberName = MemberName & """" & EscapeMdxString(.SearchValue) & """" & vbCrLf
                            End Select
                        End With
                    Next

                End If
                If SearchConditions.Item(i).ConditionType <> SearchConditionTypeEnum.Unlimited Then
                    MemberName = MemberName & vbCrLf & ")" & vbCrLf
                End If
            Next
            If FilterCondition = False Then
                MemberName = MemberName & ")" & vbCrLf
            End If

            ' The count argument of TopCount and its closing parenthesis are written in one step.
            ' The Filter parenthesis, if one was opened, has already been closed just before.
            MemberName = MemberName & "," & vbCrLf & MaxCount.ToString & vbCrLf & ")" & vbCrLf

            ' startLevel may be Nothing in a hierarchy search, so the DIMENSION PROPERTIES clause
            ' is built only when a start level exists. The listed properties belong to that one
            ' level, even though the set spans the whole hierarchy.
            If startLevel IsNot Nothing AndAlso startLevel.LevelProperties.Count > 0 Then
                Dim DimensionPro As String = ""
                If SearchConditions.Count = 1 AndAlso SearchConditions.Item(0).IncludesMemberProperties = False Then

                    'Not Return level property
                Else
                    For i = 0 To startLevel.LevelProperties.Count - 1
                        If DimensionPro <> "" Then
                            DimensionPro = DimensionPro & "," & vbCrLf
                        End If
                        DimensionPro = DimensionPro & startLevel.UniqueName & ".[" & startLevel.LevelProperties(i).Name & "]"
                    Next
                End If

                If DimensionPro <> "" Then
                    MemberName = MemberName & "DIMENSION PROPERTIES" & vbCrLf
                    MemberName = MemberName & DimensionPro & vbCrLf
                End If
            End If

            MemberName = MemberName & "ON AXIS(1)" & vbCrLf
            MemberName = MemberName & "FROM" & vbCrLf
            MemberName = MemberName & SearchMDX & vbCrLf
            ' Runs against the hierarchy's cube, which keeps the call valid when the first
            ' condition has no StartLevel. The query text is stored only after execution returns.
            cs = ExecuteMDXfromHierarchy(MemberName, SearchConditions)
            LevelSearch.SearchMDXlevelSearch = MemberName


            If Not cs Is Nothing Then
                Dim cm As Microsoft.AnalysisServices.AdomdClient.Member
                Dim mbrs As MemberCollection
                Dim mbr As Member

                For j = 0 To cs.Axes(1).Positions.Count - 1

                    mbrs = cs.Axes(1).Positions(j).Members

                    For k = 0 To mbrs.Count - 1
                        cm = mbrs.Item(k)
                        ' The server type is read from the hierarchy's first level, and each
                        ' member is attached to Levels.Item(cm.LevelDepth), the level at its own
                        ' depth. Example: a member with LevelDepth 2 gets Levels.Item(2), the
                        ' third level. A depth with no matching level throws and makes the
                        ' function return Nothing.
                        If SearchConditions.Item(0).StartHeirarchy.Levels.Item(0).ServerType = OlapServerType.ORACLE Then
                            mbr = New Member(SearchConditions.Item(0).StartHeirarchy.Levels.Item(cm.LevelDepth))
                            mbr.UniqueName = cm.UniqueName
                        Else
                            mbr = New Member(SearchConditions.Item(0).StartHeirarchy.Levels.Item(cm.LevelDepth), cm)
                        End If
                        mbr.OlapType = OlapType.Member
                        mbr.Name = cm.Name
                        mbr.UniqueName = cm.UniqueName
                        mbr.MemberCaption = cm.Caption
                        mbr.MemberChildrenCardinality = CInt(cm.ChildCount)

                        If mbr.UniqueName = SearchConditions.Item(0).StartHeirarchy.DefaultMember Then
                            mbr.MemberDefault = True
                        Else
                            mbr.MemberDefault = False
                        End If
                        ' No member property values are copied here, even when DIMENSION
                        ' PROPERTIES was requested. Each member carries only its name, unique
                        ' name, caption, child count and default flag.
                        members.Add(mbr)
                    Next
                Next

            End If

            Return members

        Catch ex As Exception
            ' As in Search, every failure collapses to Nothing.
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Returns the first N members of the first condition's StartHeirarchy, in hierarchy order. The
    ''' query takes N from the first condition's MaxCount alone and applies no filter, so no search
    ''' value, member property condition or MatchCase setting shapes the result.
    ''' </summary>
    Public Shared Function SearchHeirarchyFirstX(ByRef SearchConditions As LevelSearchConditions, Optional ByVal MatchCase As Boolean = False) As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Members

        Dim i As Integer
        Dim FilterCondition As Boolean
        Dim j As Integer
        Dim k As Integer
        Dim l As Integer
        Dim cs As CellSet
        Dim SearchMDX As String
        Dim SearchHeirarchy As String = ""
        Dim SearchLevel As String
        Dim MemberName As String
        Dim MemberPropertyName As String
        Dim intTopCount As Integer = 0
        Dim VB6Tokens() As String = Nothing
        Dim bolIsMultipleSearchValues As Boolean = False
        Dim intVB6ParseValuesLimit As Integer = 0
        Dim intVB6ParseValuesCount As Integer = 0
        Dim CaseLeftDelim As String = ""
        Dim CaseRightDelim As String = ""


        Dim HierarchyOnly As Boolean
        Try

            Dim startLevel As Level = SearchConditions.Item(0).StartLevel
            Dim sHeirarchy As String = ""

            Dim members As New Members(SearchConditions.Item(0).StartHeirarchy)
            SearchHeirarchy = SearchConditions.Item(0).StartHeirarchy.UniqueName

            'Loop through the Level Search Conditions collection and determine the limit of maximum
            'number of members from the MaxCount values specified
            Dim MaxCount As Integer = 0
            For i = 0 To SearchConditions.Count - 1
                If SearchConditions.Item(i).MaxCount > 0 Then
                    If SearchConditions.Item(i).MaxCount > MaxCount Then
                        MaxCount = SearchConditions.Item(i).MaxCount
                    End If
                End If
            Next

            'If there was not an anyone with MaxCount or explicit value then
            'set MaxCount to be unlimited without Server Side Filter condition
            If MaxCount = 0 Then
                MaxCount = 2147483646
            End If

            FilterCondition = True
            For i = 0 To SearchConditions.Count - 1
                If SearchConditions.Item(i).ConditionType <> SearchConditionTypeEnum.Unlimited Then
                    FilterCondition = False
                    Exit For
                End If
            Next


            'Set the cube name
            SearchMDX = NormalizeOlapItemString(SearchConditions.Item(0).StartHeirarchy.Cube.Name)

            'Head
            'The head is coincident to a the following subselect statement:
            'WITH MEMBER [Measures].[__CQ_TAIL] AS 'Rank(Tail(Order([Hierarchy Name],[Hierarchy Name].CurrentMember),20),[Hierarchy Name].CurrentMember)' SELECT {[Measures].__CQ_TAIL} ON AXIS(0) FROM [Cube Name] WHERE Filter([Hierarchy Name].Members,[Measures].__CQ_TAIL>0) ORDER BY [Measures].__CQ_TAIL 

            MemberName = ""
            MemberName = MemberName & "SELECT" & vbCrLf
            MemberName = MemberName & "{}" & vbCrLf & "ON AXIS(0)," & vbCrLf
            ' Head returns the leading N members of its set in set order. AllMembers lists the
            ' hierarchy in natural hierarchy order and includes calculated members. Example:
            ' MaxCount 20 returns the first 20 members, while a MaxCount of 0 or less asks Head
            ' for no members.
            MemberName = MemberName & "HEAD" & vbCrLf
            MemberName = MemberName & "(" & vbCrLf
            MemberName = MemberName & "{" & vbCrLf
            MemberName = MemberName & SearchHeirarchy
            MemberName = MemberName & ".AllMembers"
            ' The count is taken straight from the first condition's MaxCount, with no fallback
            ' when that value is zero.
            MemberName = MemberName & vbCrLf & "}" & vbCrLf & "," & vbCrLf & SearchConditions.Item(0).MaxCount.ToString & vbCrLf & ")"

            MemberName = MemberName & "ON AXIS(1)" & vbCrLf
            MemberName = MemberName & "FROM" & vbCrLf
            MemberName = MemberName & SearchMDX & vbCrLf


            ' Runs on the hierarchy's cube and records the query text, just as SearchHeirarchy
            ' does.
            cs = ExecuteMDXfromHierarchy(MemberName, SearchConditions)
            LevelSearch.SearchMDXlevelSearch = MemberName


            If Not cs Is Nothing Then
                Dim sStart As String = ""
                Dim cm As Microsoft.AnalysisServices.AdomdClient.Member
                Dim mbrs As MemberCollection
                Dim mbr As Member

                For j = 0 To cs.Axes(1).Positions.Count - 1

                    mbrs = cs.Axes(1).Positions(j).Members

                    For k = 0 To mbrs.Count - 1
                        cm = mbrs.Item(k)
                        ' The mapping matches SearchHeirarchy. The server type comes from the
                        ' first level, each member's level is chosen by its LevelDepth, and no
                        ' member property values are copied.
                        If SearchConditions.Item(0).StartHeirarchy.Levels.Item(0).ServerType = OlapServerType.ORACLE Then
                            mbr = New Member(SearchConditions.Item(0).StartHeirarchy.Levels.Item(cm.LevelDepth))
                            mbr.UniqueName = cm.UniqueName
                        Else
                            mbr = New Member(SearchConditions.Item(0).StartHeirarchy.Levels.Item(cm.LevelDepth), cm)


                        End If
                        mbr.OlapType = OlapType.Member
                        mbr.Name = cm.Name
                        mbr.UniqueName = cm.UniqueName
                        mbr.MemberCaption = cm.Caption
                        mbr.MemberChildrenCardinality = CInt(cm.ChildCount)

                        If mbr.UniqueName = SearchConditions.Item(0).StartHeirarchy.DefaultMember Then
                            mbr.MemberDefault = True
                        Else
                            mbr.MemberDefault = False
                        End If
                        members.Add(mbr)
                    Next
                Next

            End If

            Return members

        Catch ex As Exception
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Mirror of SearchHeirarchyFirstX that uses Tail, returning the last N members of the
    ''' hierarchy's AllMembers set in their original order. Only the first condition's
    ''' StartHeirarchy and MaxCount shape the query.
    ''' </summary>
    Public Shared Function SearchHeirarchyLastX(ByRef SearchConditions As LevelSearchConditions, Optional ByVal MatchCase As Boolean = False) As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Members

        Dim i As Integer
        Dim j As Integer
        Dim k As Integer
        Dim cs As CellSet
        Dim SearchMDX As String
        Dim SearchHeirarchy As String = ""
        Dim MemberName As String
        Dim intTopCount As Integer = 0
        Dim VB6Tokens() As String = Nothing
        Dim bolIsMultipleSearchValues As Boolean = False
        Dim intVB6ParseValuesLimit As Integer = 0
        Dim intVB6ParseValuesCount As Integer = 0
        Dim CaseLeftDelim As String = ""
        Dim CaseRightDelim As String = ""


        Try

            Dim startLevel As Level = SearchConditions.Item(0).StartLevel
            Dim sHeirarchy As String = ""

            Dim members As New Members(SearchConditions.Item(0).StartHeirarchy)
            SearchHeirarchy = SearchConditions.Item(0).StartHeirarchy.UniqueName

            Dim MaxCount As Integer = 0


            'Set the cube name
            SearchMDX = NormalizeOlapItemString(SearchConditions.Item(0).StartHeirarchy.Cube.Name)

            MemberName = ""
            MemberName = MemberName & "SELECT" & vbCrLf
            MemberName = MemberName & "{}" & vbCrLf & "ON AXIS(0)," & vbCrLf
            ' Tail keeps the set's order for the members it returns. Example: MaxCount 5 returns
            ' the final five members of AllMembers in the same sequence in which they appear
            ' there.
            MemberName = MemberName & "TAIL" & vbCrLf
            MemberName = MemberName & "(" & vbCrLf
            MemberName = MemberName & "{" & vbCrLf
            MemberName = MemberName & SearchHeirarchy
            MemberName = MemberName & ".AllMembers"
            MemberName = MemberName & vbCrLf & "}" & vbCrLf & "," & vbCrLf & SearchConditions.Item(0).MaxCount.ToString & vbCrLf & ")"

            MemberName = MemberName & "ON AXIS(1)" & vbCrLf
            MemberName = MemberName & "FROM" & vbCrLf
            MemberName = MemberName & SearchMDX & vbCrLf


            ' The query runs on the hierarchy's cube, so a Nothing StartLevel does not block it.
            ' The text is recorded after execution returns.
            cs = ExecuteMDXfromHierarchy(MemberName, SearchConditions)
            LevelSearch.SearchMDXlevelSearch = MemberName


            If Not cs Is Nothing Then
                Dim cm As Microsoft.AnalysisServices.AdomdClient.Member
                Dim mbrs As MemberCollection
                Dim mbr As Member

                For j = 0 To cs.Axes(1).Positions.Count - 1

                    mbrs = cs.Axes(1).Positions(j).Members

                    For k = 0 To mbrs.Count - 1
                        cm = mbrs.Item(k)
                        ' As in SearchHeirarchyFirstX, the server type is read from the
                        ' hierarchy's first level because startLevel may be Nothing.
                        If SearchConditions.Item(0).StartHeirarchy.Levels.Item(0).ServerType = OlapServerType.ORACLE Then
                            mbr = New Member(SearchConditions.Item(0).StartHeirarchy.Levels.Item(cm.LevelDepth))
                            mbr.UniqueName = cm.UniqueName
                        Else
                            mbr = New Member(SearchConditions.Item(0).StartHeirarchy.Levels.Item(cm.LevelDepth), cm)


                        End If
                        mbr.OlapType = OlapType.Member
                        mbr.Name = cm.Name
                        mbr.UniqueName = cm.UniqueName
                        mbr.MemberCaption = cm.Caption
                        mbr.MemberChildrenCardinality = CInt(cm.ChildCount)

                        If mbr.UniqueName = SearchConditions.Item(0).StartHeirarchy.DefaultMember Then
                            mbr.MemberDefault = True
                        Else
                            mbr.MemberDefault = False
                        End If
                        members.Add(mbr)
                    Next
                Next

            End If

            Return members

        Catch ex As Exception
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Retrieve a collection of members from a level based on the given search conditions over a member's properties, returning only a distinct
    ''' collection of values
    ''' </summary>
    ''' <param name="SearchConditions">LevelSearchConditions object specfying the search parameters</param>
    ''' <remarks>No match case parameter is specified with this routine as it is understood that values which are 
    ''' found to exist and are distinct from one another by only a matter of case will always be reported as distinct and unique.</remarks>
    Public Shared Function DistinctSearch(ByRef SearchConditions As LevelSearchConditions) As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Members

        ' Builds SELECT Distinct(TopCount(Filter(AddCalculatedMembers(level.MEMBERS), conditions),
        ' MaxCount)) ON AXIS(0) FROM [cube]. Unlike Search, the members come back on axis 0 and no
        ' other axis is requested. Conditions are compared without Lcase and without multi-value
        ' tokens, and each returned member is enriched with server property values fetched member
        ' by member. The query text is not stored in SearchMDXlevelSearch.
        Dim i As Integer
        Dim FilterCondition2 As Boolean
        Dim j As Integer
        Dim k As Integer
        Dim cs As CellSet
        Dim SearchMDX As String
        Dim LevelName As String
        Dim FilterCondition As Boolean
        Dim intTopCount As Integer = 0

        Try

            'Retrieve and set the start level
            Dim startLevel As Level = SearchConditions.Item(0).StartLevel

            Dim mbr As Member
            Dim members As New Members(startLevel, Nothing)
            ' Uses the same IsValid gate as Search. Invalid input returns the empty collection
            ' before any query text is built.
            If Not SearchConditions.IsValid Then
                Return members
            End If

            Dim cm As Microsoft.AnalysisServices.AdomdClient.Member
            Dim mbrs As Microsoft.AnalysisServices.AdomdClient.MemberCollection
            Dim mbrpropsearchcond As MemberPropertySearchCondition
            Dim mbrprop As MemberProperty
            Dim mbrprop2 As Microsoft.AnalysisServices.AdomdClient.MemberProperty
            ' OffSet stays 0 in this function, so the positional property reads below use the
            ' indexes 18 to 21 as written.
            Dim OffSet As Integer = 0
            Dim mbrstring As String
            Dim modmbrstring As String

            'Loop through the Level Search Conditions collection and determine the limit of maximum
            'number of members from the MaxCount values specified
            Dim MaxCount As Integer = 0
            ' The TopCount limit follows the rule in Search: the largest positive MaxCount, or
            ' 2147483646 when none is positive.
            For i = 0 To SearchConditions.Count - 1
                If SearchConditions.Item(i).MaxCount > 0 Then
                    If SearchConditions.Item(i).MaxCount > MaxCount Then
                        MaxCount = SearchConditions.Item(i).MaxCount
                    End If
                End If
            Next

            'If there was not an anyone with MaxCount or explicit value then
            'set MaxCount to be unlimited without Server Side Filter condition
            If MaxCount = 0 Then
                MaxCount = 2147483646
            End If

            FilterCondition2 = True
            For i = 0 To SearchConditions.Count - 1
                If SearchConditions.Item(i).ConditionType <> SearchConditionTypeEnum.Unlimited Then
                    FilterCondition2 = False
                    Exit For
                End If
            Next

            'Set the cube name
            SearchMDX = NormalizeOlapItemString(startLevel.Cube.Name)

            LevelName = ""
            LevelName = LevelName & "SELECT" & vbCrLf
            ' Distinct removes duplicate members from the TopCount result and keeps the first
            ' occurrence of each. The number of returned members can only shrink below MaxCount,
            ' never exceed it.
            LevelName = LevelName & "Distinct" & vbCrLf
            LevelName = LevelName & "(" & vbCrLf

            LevelName = LevelName & "TopCount" & vbCrLf
            LevelName = LevelName & "(" & vbCrLf
            If FilterCondition2 = False Then
                LevelName = LevelName & "Filter" & vbCrLf & "(" & vbCrLf
            End If
            ' .MEMBERS alone lists only the level's regular members, and AddCalculatedMembers adds
            ' its calculated ones. The combined set feeds Filter, or TopCount directly when every
            ' condition is Unlimited.
            LevelName = LevelName & "AddCalculatedMembers" & vbCrLf & "(" & vbCrLf
            LevelName = LevelName & startLevel.UniqueName & ".MEMBERS"
            LevelName = LevelName & vbCrLf & ")" & vbCrLf
            Dim bolConditionWritten As Boolean = False
            For i = 0 To SearchConditions.Count - 1
                If SearchConditions.Item(i).ConditionType <> SearchConditionTypeEnum.Unlimited Then
                    ' The first written condition follows a comma; every condition writes its
                    ' own OperatorType, and a later one with OperatorNone is joined with AND.
                    ' No Lcase wrapping is used, so every comparison here is case sensitive.
                    If bolConditionWritten Then
                        If SearchConditions.Item(i).OperatorType = SearchOperatorTypeEnum.OperatorNone Then
                            LevelName = LevelName & "AND" & vbCrLf
                        End If
                    Else
                        LevelName = LevelName & "," & vbCrLf
                    End If
                    ' Setting the flag after the branch marks every later condition as a
                    ' continuation. Example: conditions with OperatorNone and then OperatorOr give
                    ' , (c1) OR (c2), while two OperatorNone conditions give , (c1) AND (c2).
                    bolConditionWritten = True

                    'For first condition only return OperatorTypeEnum.Unlimited
                    Select Case SearchConditions.Item(i).OperatorType
                        Case SearchOperatorTypeEnum.OperatorNone
                        Case SearchOperatorTypeEnum.OperatorAnd
                            LevelName = LevelName & "AND" & vbCrLf
                        Case SearchOperatorTypeEnum.OperatorOr
                            LevelName = LevelName & "OR" & vbCrLf
                        Case SearchOperatorTypeEnum.OperatorAndNot
                            LevelName = LevelName & "AND NOT" & vbCrLf
                        Case SearchOperatorTypeEnum.OperatorOrNot
                            LevelName = LevelName & "OR NOT" & vbCrLf
                    End Select

                    LevelName = LevelName & vbCrLf & "(" & vbCrLf


                    Select Case SearchConditions.Item(i).ConditionType

                        ' The text conditions use only each condition's single SearchValue and are
                        ' never wrapped in Lcase. Example: BeginsWith "Sm" gives
                        ' Left([H].CurrentMember.Name, 2) = "Sm", which matches Smith but not
                        ' smith.
                        Case SearchConditionTypeEnum.Equals
                            LevelName = LevelName & startLevel.Heirarchy.UniqueName
                            LevelName = LevelName & ".CurrentMember."
                            LevelName = LevelName & SearchConditions.Item(i).PropertyName
                            LevelName = LevelName & "="
                            LevelName = LevelName & """" & EscapeMdxString(SearchConditions.Item(i).SearchValue) & """"

                        Case SearchConditionTypeEnum.BeginsWith
                            LevelName = LevelName & "Left" & vbCrLf
                            LevelName = LevelName & "(" & vbCrLf
                            LevelName = LevelName & startLevel.Heirarchy.UniqueName
                            LevelName = LevelName & ".CurrentMember."
                            LevelName = LevelName & SearchConditions.Item(i).PropertyName
                            LevelName = LevelName & ", " & vbCrLf
                            LevelName = LevelName & "" & Len(SearchConditions.Item(i).SearchValue).ToString & vbCrLf
                            LevelName = LevelName & ")" & vbCrLf
                            LevelName = LevelName & "=" & vbCrLf
                            LevelName = LevelName & """" & EscapeMdxString(SearchConditions.Item(i).SearchValue) & """" & vbCrLf


                        ' EndsWith and Contains take the hierarchy from this condition's own
                        ' StartLevel, while the other branches use the first condition's start
                        ' level. Both produce the same text when all conditions share one level.
                        Case SearchConditionTypeEnum.EndsWith
                            LevelName = LevelName & "Right" & vbCrLf
                            LevelName = LevelName & "(" & vbCrLf
                            LevelName = LevelName & SearchConditions.Item(i).StartLevel.Heirarchy.UniqueName
                            LevelName = LevelName & ".CurrentMember."
                            LevelName = LevelName & SearchConditions.Item(i).PropertyName
                            LevelName = LevelName & ", " & vbCrLf
                            LevelName = LevelName & "" & Len(SearchConditions.Item(i).SearchValue).ToString & vbCrLf
                            LevelName = LevelName & ")" & vbCrLf
                            LevelName = LevelName & "=" & vbCrLf
                            LevelName = LevelName & """" & EscapeMdxString(SearchConditions.Item(i).SearchValue) & """" & vbCrLf

                        Case SearchConditionTypeEnum.Contains
                            LevelName = LevelName & "InStr" & vbCrLf & "(" & vbCrLf
                            LevelName = LevelName & SearchConditions.Item(i).StartLevel.Heirarchy.UniqueName
                            LevelName = LevelName & ".CurrentMember."
                            LevelName = LevelName & SearchConditions.Item(i).PropertyName
                            LevelName = LevelName & ", " & vbCrLf
                            LevelName = LevelName & """" & EscapeMdxString(SearchConditions.Item(i).SearchValue) & """" & vbCrLf
                            LevelName = LevelName & ")" & vbCrLf
                            LevelName = LevelName & "> 0" & vbCrLf

                        Case SearchConditionTypeEnum.Smaller
                            LevelName = LevelName & startLevel.Heirarchy.UniqueName
                            LevelName = LevelName & ".CurrentMember."
                            LevelName = LevelName & SearchConditions.Item(i).PropertyName
                            LevelName = LevelName & "<"
                            LevelName = LevelName & """" & EscapeMdxString(SearchConditions.Item(i).SearchValue) & """"

                        Case SearchConditionTypeEnum.SmallerOrEqual
                            LevelName = LevelName & startLevel.Heirarchy.UniqueName
                            LevelName = LevelName & ".CurrentMember."
                            LevelName = LevelName & SearchConditions.Item(i).PropertyName
                            LevelName = LevelName & "<="
                            LevelName = LevelName & """" & EscapeMdxString(SearchConditions.Item(i).SearchValue) & """"

                        Case SearchConditionTypeEnum.Greater, SearchConditionTypeEnum.GreaterOrEqual
                            LevelName = LevelName & startLevel.Heirarchy.UniqueName
                            LevelName = LevelName & ".CurrentMember."
                            LevelName = LevelName & SearchConditions.Item(i).PropertyName
                            LevelName = LevelName & If(SearchConditions.Item(i).ConditionType = SearchConditionTypeEnum.GreaterOrEqual, ">=", ">")
                            LevelName = LevelName & """" & EscapeMdxString(SearchConditions.Item(i).SearchValue) & """"

                    End Select


                End If

                'Generate MemberProperty Conditions
                'Go through each memberpropertycondition, if olaptype is member property
                If SearchConditions.Item(i).IncludesMemberProperties Then
                    ' Property conditions are written only for a valid condition that includes
                    ' member properties. Each starts with its operator word, with OperatorNone
                    ' meaning AND, and compares Properties("name") with a quoted, escaped literal.
                    If SearchConditions.Item(i).IsValid Then
                        For j = 0 To SearchConditions.Item(i).MemberPropertyConditions.Count - 1

                            mbrpropsearchcond = SearchConditions.Item(i).MemberPropertyConditions.Item(j)

                            Select Case mbrpropsearchcond.OperatorType

                                Case SearchOperatorTypeEnum.OperatorNone, SearchOperatorTypeEnum.OperatorAnd
                                    LevelName = LevelName & "AND" & vbCrLf
                                Case SearchOperatorTypeEnum.OperatorOr
                                    LevelName = LevelName & "OR" & vbCrLf
                                Case SearchOperatorTypeEnum.OperatorAndNot
                                    LevelName = LevelName & "AND NOT" & vbCrLf
                                Case SearchOperatorTypeEnum.OperatorOrNot
                                    LevelName = LevelName & "OR NOT" & vbCrLf

                            End Select

                            Select Case mbrpropsearchcond.ConditionType

                                Case SearchConditionTypeEnum.Equals
                                    LevelName = LevelName & startLevel.Heirarchy.UniqueName
                                    LevelName = LevelName & ".CurrentMember."
                                    LevelName = LevelName & "Properties" & "("
                                    LevelName = LevelName & """" & EscapeMdxString(mbrpropsearchcond.MemberPropertyName) & """"
                                    LevelName = LevelName & ")"
                                    LevelName = LevelName & "="
                                    LevelName = LevelName & """" & EscapeMdxString(mbrpropsearchcond.SearchValue) & """" & vbCrLf

                                Case SearchConditionTypeEnum.BeginsWith
                                    LevelName = LevelName & "Left" & vbCrLf
                                    LevelName = LevelName & "(" & vbCrLf
                                    LevelName = LevelName & startLevel.Heirarchy.UniqueName
                                    LevelName = LevelName & ".CurrentMember."
                                    LevelName = LevelName & "Properties" & "("
                                    LevelName = LevelName & """" & EscapeMdxString(mbrpropsearchcond.MemberPropertyName) & """"
                                    LevelName = LevelName & ")"
                                    LevelName = LevelName & ","
                                    LevelName = LevelName & "" & Len(mbrpropsearchcond.SearchValue).ToString & vbCrLf
                                    LevelName = LevelName & ")" & vbCrLf
                                    LevelName = LevelName & "=" & vbCrLf
                                    LevelName = LevelName & """" & EscapeMdxString(mbrpropsearchcond.SearchValue) & """" & vbCrLf

                                Case SearchConditionTypeEnum.EndsWith
                                    LevelName = LevelName & "Right" & vbCrLf
                                    LevelName = LevelName & "(" & vbCrLf
                                    LevelName = LevelName & startLevel.Heirarchy.UniqueName
                                    LevelName = LevelName & ".CurrentMember."
                                    LevelName = LevelName & "Properties" & "("
                                    LevelName = LevelName & """" & EscapeMdxString(mbrpropsearchcond.MemberPropertyName) & """"
                                    LevelName = LevelName & ")"
                                    LevelName = LevelName & ","
                                    LevelName = LevelName & "" & Len(mbrpropsearchcond.SearchValue).ToString & vbCrLf
                                    LevelName = LevelName & ")" & vbCrLf
                                    LevelName = LevelName & "=" & vbCrLf
                                    LevelName = LevelName & """" & EscapeMdxString(mbrpropsearchcond.SearchValue) & """" & vbCrLf

                                Case SearchConditionTypeEnum.Contains
                                    LevelName = LevelName & "InStr" & vbCrLf
                                    LevelName = LevelName & "(" & vbCrLf
                                    LevelName = LevelName & startLevel.Heirarchy.UniqueName
                                    LevelName = LevelName & ".CurrentMember."
                                    LevelName = LevelName & "Properties" & "("
                                    LevelName = LevelName & """" & EscapeMdxString(mbrpropsearchcond.MemberPropertyName) & """"
                                    LevelName = LevelName & ")"
                                    LevelName = LevelName & ","
                                    LevelName = LevelName & """" & EscapeMdxString(mbrpropsearchcond.SearchValue.ToString) & """" & vbCrLf
                                    LevelName = LevelName & ")" & vbCrLf
                                    LevelName = LevelName & "> 0" & vbCrLf

                                Case SearchConditionTypeEnum.Smaller
                                    LevelName = LevelName & startLevel.Heirarchy.UniqueName
                                    LevelName = LevelName & ".CurrentMember."
                                    LevelName = LevelName & "Properties" & "("
                                    LevelName = LevelName & """" & EscapeMdxString(mbrpropsearchcond.MemberPropertyName) & """"
                                    LevelName = LevelName & ")"
                                    LevelName = LevelName & "<"
                                    LevelName = LevelName & """" & EscapeMdxString(mbrpropsearchcond.SearchValue) & """" & vbCrLf

                                Case SearchConditionTypeEnum.SmallerOrEqual
                                    LevelName = LevelName & startLevel.Heirarchy.UniqueName
                                    LevelName = LevelName & ".CurrentMember."
                                    LevelName = LevelName & "Properties" & "("
                                    LevelName = LevelName & """" & EscapeMdxString(mbrpropsearchcond.MemberPropertyName) & """"
                                    LevelName = LevelName & ")"
                                    LevelName = LevelName & "<="
                                    LevelName = LevelName & """" & EscapeMdxString(mbrpropsearchcond.SearchValue) & """" & vbCrLf

                                Case SearchConditionTypeEnum.Greater, SearchConditionTypeEnum.GreaterOrEqual
                                    LevelName = LevelName & startLevel.Heirarchy.UniqueName
                                    LevelName = LevelName & ".CurrentMember."
                                    LevelName = LevelName & "Properties" & "("
                                    LevelName = LevelName & """" & EscapeMdxString(mbrpropsearchcond.MemberPropertyName) & """"
                                    LevelName = LevelName & ")"
                                    LevelName = LevelName & If(mbrpropsearchcond.ConditionType = SearchConditionTypeEnum.GreaterOrEqual, ">=", ">")
                                    LevelName = LevelName & """" & EscapeMdxString(mbrpropsearchcond.SearchValue) & """" & vbCrLf

                            End Select

                        Next

                    End If

                End If

                ' Closes the group opened before this condition's text. The same Unlimited test
                ' guards both the opening and the closing, so the parentheses stay balanced.
                If SearchConditions.Item(i).ConditionType <> SearchConditionTypeEnum.Unlimited Then
                    LevelName = LevelName & vbCrLf & ")" & vbCrLf
                End If

            Next
            If FilterCondition2 = False Then
                LevelName = LevelName & ")" & vbCrLf
            End If
            LevelName = LevelName & "," & vbCrLf
            LevelName = LevelName & MaxCount.ToString & vbCrLf
            LevelName = LevelName & ")" & vbCrLf
            ' The second closing parenthesis ends Distinct, which was opened right after SELECT.
            ' The whole set is then placed on axis 0.
            LevelName = LevelName & ")" & vbCrLf
            LevelName = LevelName & "ON AXIS(0)" & vbCrLf
            LevelName = LevelName & "FROM" & vbCrLf
            LevelName = LevelName & SearchMDX & vbCrLf
            ' The query runs on the cube of the first condition's start level. Unlike Search, its
            ' text is not written to the shared property.
            cs = ExecuteMDX(LevelName, SearchConditions)

            If Not cs Is Nothing Then

                ' Members are read from axis 0 here, because this query places its set on that
                ' axis.
                For i = 0 To cs.Axes(0).Positions.Count - 1
                    mbrs = cs.Axes(0).Positions(i).Members
                    For j = 0 To mbrs.Count - 1
                        cm = mbrs.Item(j)
                        If startLevel.ServerType = OlapServerType.ORACLE Then
                            mbr = New Member(startLevel)
                            mbr.UniqueName = cm.UniqueName
                        Else
                            mbr = New Member(startLevel, cm)
                        End If
                        mbr.OlapType = OlapType.Member
                        mbr.Name = cm.Name
                        mbr.UniqueName = cm.UniqueName
                        mbr.MemberCaption = cm.Caption
                        mbr.MemberChildrenCardinality = CInt(cm.ChildCount)

                        If mbr.UniqueName = startLevel.Heirarchy.DefaultMember Then
                            mbr.MemberDefault = True
                        Else
                            mbr.MemberDefault = False
                        End If
                        'Set Measures Dim Attributes
                        Try
                            ' FetchAllProperties is called for each member before four properties
                            ' are picked by position, at indexes 18 to 21 plus OffSet. DBNull
                            ' values are skipped. Any exception, such as a property collection too
                            ' short for one of the indexes, ends the reads at that point and keeps
                            ' the values already set, and the member is still added.
                            cm.FetchAllProperties()
                            If Not IsDBNull(cm.MemberProperties.Item(18 + OffSet).Value) Then
                                ' The expression text is passed through
                                ' CommonRoutines.OptimizeMdxCommand, and every CRLF is then
                                ' removed, so MemberExpression is stored on one line.
                                mbr.MemberExpression = Replace(CommonRoutines.OptimizeMdxCommand(CStr(cm.MemberProperties.Item(18 + OffSet).Value)), vbCrLf, "")
                            End If

                            ' If MemberExpression is still Nothing after the read, it becomes an
                            ' empty string. An exception thrown before this line skips that step.
                            If mbr.MemberExpression Is Nothing Then
                                mbr.MemberExpression = ""
                            End If

                            If Not IsDBNull(cm.MemberProperties.Item(19 + OffSet).Value) Then
                                mbr.MemberKey = CStr(cm.MemberProperties.Item(19 + OffSet).Value)
                            End If

                            If Not IsDBNull(cm.MemberProperties.Item(20 + OffSet).Value) Then
                                mbr.MemberIsPlaceholder = CBool(cm.MemberProperties.Item(20 + OffSet).Value)
                            End If

                            If Not IsDBNull(cm.MemberProperties.Item(21 + OffSet).Value) Then
                                mbr.MemberIsData = CBool(cm.MemberProperties.Item(21 + OffSet).Value)
                            End If
                        Catch ex As Exception
                        End Try

                        ' Each property the level declares is looked up among the member's
                        ' returned properties by unique name, built as the level's unique name
                        ' plus the bracketed property name. Example: the level [Geo].[City] and
                        ' the property Population give [Geo].[City].[Population]. String.Equals
                        ' makes the match exact and case sensitive.
                        If startLevel.LevelProperties.Count > 0 Then
                            For k = 0 To startLevel.LevelProperties.Count - 1
                                ' A fresh MemberProperty is created for each level property but is
                                ' added to the member only when a matching server property is
                                ' found. Otherwise it is dropped.
                                mbrprop = New MemberProperty(mbr)
                                mbrstring = ""
                                mbrstring = mbrstring & startLevel.UniqueName & "."
                                mbrstring = mbrstring & "[" & startLevel.LevelProperties.Item(k).Name & "]"

                                mbrprop.UniqueName = mbrstring
                                If Not cm.MemberProperties Is Nothing Then
                                    If cm.MemberProperties.Count > 0 Then
                                        For Each dimp As Microsoft.AnalysisServices.AdomdClient.MemberProperty In cm.MemberProperties
                                            If dimp.UniqueName.Equals(mbrstring) Then
                                                Try
                                                    Dim cnt As Integer
                                                    ' The display name keeps only the text after the
                                                    ' last "].[" and then loses any "]". Example:
                                                    ' "[Geo].[City].[Population]" gives "Population". A
                                                    ' plain "[Population]" has no "].[", so both
                                                    ' brackets are stripped, again giving "Population".
                                                    ' A failure while copying is swallowed, and that
                                                    ' property is skipped.
                                                    cnt = InStrRev(dimp.Name, "].[")
                                                    If cnt > 0 Then
                                                        modmbrstring = Mid(dimp.Name, cnt + Len("].["))
                                                    Else
                                                        modmbrstring = Replace(dimp.Name, "[", "")
                                                    End If
                                                    modmbrstring = Replace(modmbrstring, "]", "")
                                                    mbrprop.Name = modmbrstring
                                                    mbrprop.Value = dimp.Value
                                                    mbr.AddCustomMemberProperty(mbrprop)
                                                Catch ex As Exception
                                                End Try

                                            End If
                                        Next
                                    End If
                                End If
                            Next
                        End If
                        ' The member is added whether or not any of its property values could be
                        ' read.
                        members.Add(mbr)
                    Next
                Next

            End If
            Return members

        Catch ex As Exception
            ' Only failures outside the per-member Try blocks reach this point.
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Returns the distinct formatted values of one member property across a level's members. A
    ''' single query sorts the members by the property and keeps each member whose value differs
    ''' from that of the member before it in sorted order. There is no outer Try, so a failure to
    ''' build or run the query is thrown to the caller. Errors while reading cells are swallowed,
    ''' and the values gathered so far are returned.
    ''' </summary>
    Public Shared Function GetDistinctMemberPropertyValues(ByRef StartLevel As Level, ByVal MemberPropertyName As String) As GarroTix.Strings.StringCollection

        Dim cs As CellSet
        Dim SearchMDX As String
        Dim LevelName As String
        Dim c As Cell
        ' The property name ends up inside a double-quoted MDX string, which itself sits inside a
        ' single-quoted WITH definition. Double quotes are therefore doubled first, and then
        ' single quotes. Example: O'Neil"s becomes O''Neil""s.
        Dim PropertyNameLiteral As String = Replace(EscapeMdxString(MemberPropertyName), "'", "''")

        'Set the cube name
        SearchMDX = NormalizeOlapItemString(StartLevel.Cube.Name)

        LevelName = ""
        LevelName = LevelName & "WITH" & vbCrLf
        LevelName = LevelName & "SET" & vbCrLf
        LevelName = LevelName & "[myTempSet]" & vbCrLf
        LevelName = LevelName & "AS" & vbCrLf
        LevelName = LevelName & "'" & vbCrLf
        ' [myTempSet] holds the level's members ordered ascending by the property. BASC sorts
        ' across the whole set and ignores the hierarchy, so members with equal values end up next
        ' to each other.
        LevelName = LevelName & "Order" & vbCrLf
        LevelName = LevelName & "(" & vbCrLf
        LevelName = LevelName & StartLevel.UniqueName & ".MEMBERS," & vbCrLf
        LevelName = LevelName & StartLevel.Heirarchy.UniqueName & ".Properties(""" & PropertyNameLiteral & """)," & vbCrLf
        LevelName = LevelName & "BASC" & vbCrLf
        LevelName = LevelName & ")" & vbCrLf
        LevelName = LevelName & "'" & vbCrLf
        LevelName = LevelName & "MEMBER" & vbCrLf
        LevelName = LevelName & "[Measures].[myTempOriginalRank]" & vbCrLf
        LevelName = LevelName & "AS" & vbCrLf
        LevelName = LevelName & "'" & vbCrLf
        ' [myTempOriginalRank] is the 1-based position of the current member in the level's
        ' unsorted .MEMBERS set. [myTempSortedRank] is its position in [myTempSet]. Together they
        ' let a member found in sorted order be located again in the original set.
        LevelName = LevelName & "Rank" & vbCrLf
        LevelName = LevelName & "(" & vbCrLf
        LevelName = LevelName & StartLevel.Heirarchy.UniqueName & ".CurrentMember," & vbCrLf
        LevelName = LevelName & StartLevel.UniqueName & ".MEMBERS" & vbCrLf
        LevelName = LevelName & ")" & vbCrLf
        LevelName = LevelName & "'" & vbCrLf
        LevelName = LevelName & "MEMBER" & vbCrLf
        LevelName = LevelName & "[Measures].[myTempSortedRank]" & vbCrLf
        LevelName = LevelName & "AS" & vbCrLf
        LevelName = LevelName & "'" & vbCrLf
        LevelName = LevelName & "Rank" & vbCrLf
        LevelName = LevelName & "(" & vbCrLf
        LevelName = LevelName & StartLevel.Heirarchy.UniqueName & ".CurrentMember," & vbCrLf
        LevelName = LevelName & "[myTempSet]" & vbCrLf
        LevelName = LevelName & ")" & vbCrLf
        LevelName = LevelName & "'" & vbCrLf
        ' [myTempProperty N] is the current member's property value. It is the only measure placed
        ' on axis 0, so each cell holds one property value.
        LevelName = LevelName & "MEMBER" & vbCrLf
        LevelName = LevelName & "[Measures].[myTempProperty N]" & vbCrLf
        LevelName = LevelName & "AS" & vbCrLf
        LevelName = LevelName & "'" & vbCrLf
        LevelName = LevelName & StartLevel.Heirarchy.UniqueName & ".Properties(""" & PropertyNameLiteral & """)" & vbCrLf
        LevelName = LevelName & "'" & vbCrLf
        LevelName = LevelName & "MEMBER" & vbCrLf
        ' [myTempProperty N-1] fetches the value of the member just before the current one in
        ' sorted order. Subset is 0-based and ranks are 1-based, so SortedRank - 1 - 1 is the
        ' previous member's index. Example: sorted rank 4 gives Subset([myTempSet], 2, 1).Item(0),
        ' the third sorted member. If its original rank is 9, subtracting 1 gives
        ' .MEMBERS.Item(8), that same member, whose property is read.
        LevelName = LevelName & "[Measures].[myTempProperty N-1]" & vbCrLf
        LevelName = LevelName & "AS" & vbCrLf
        LevelName = LevelName & "'" & vbCrLf
        LevelName = LevelName & StartLevel.UniqueName & ".MEMBERS.Item"
        LevelName = LevelName & "(" & vbCrLf
        LevelName = LevelName & "(" & "Subset" & "("
        LevelName = LevelName & "[myTempSet], "
        LevelName = LevelName & "("
        LevelName = LevelName & StartLevel.Heirarchy.UniqueName & ".CurrentMember,"
        LevelName = LevelName & "[Measures].[myTempSortedRank]"
        LevelName = LevelName & ") - 1 - 1, 1).Item(0),"
        LevelName = LevelName & "[Measures].[myTempOriginalRank]) - 1).Properties(""" & PropertyNameLiteral & """)"
        LevelName = LevelName & "'" & vbCrLf
        LevelName = LevelName & "MEMBER" & vbCrLf
        LevelName = LevelName & "[Measures].[myTempCompareCheck]" & vbCrLf
        LevelName = LevelName & "AS" & vbCrLf
        LevelName = LevelName & "'" & vbCrLf
        ' [myTempCompareCheck] is NULL when the value equals the previous member's value and 1
        ' otherwise. The Filter on axis 1, which tests Not IsEmpty, therefore keeps each member
        ' that starts a new value. Example: for the sorted values A, A, B, C, C, the second A and
        ' the second C are dropped.
        LevelName = LevelName & "IIf" & vbCrLf
        LevelName = LevelName & "("
        LevelName = LevelName & "[Measures].[myTempProperty N-1] = [Measures].[myTempProperty N], NULL, 1"
        LevelName = LevelName & ")" & vbCrLf
        LevelName = LevelName & "'" & vbCrLf
        ' Axis 1 holds the filtered members and axis 0 the single property measure. The cell set
        ' therefore has one cell per kept member, in sorted order.
        LevelName = LevelName & "SELECT" & vbCrLf
        LevelName = LevelName & "{" & vbCrLf
        LevelName = LevelName & "[Measures].[myTempProperty N]" & vbCrLf
        LevelName = LevelName & "}" & vbCrLf
        LevelName = LevelName & "ON AXIS(0)," & vbCrLf
        LevelName = LevelName & "{" & vbCrLf
        LevelName = LevelName & "Filter" & vbCrLf
        LevelName = LevelName & "(" & vbCrLf
        LevelName = LevelName & "[myTempSet]," & vbCrLf
        LevelName = LevelName & "Not IsEmpty([Measures].[myTempCompareCheck])" & vbCrLf
        LevelName = LevelName & ")" & vbCrLf
        LevelName = LevelName & "}" & vbCrLf
        LevelName = LevelName & "ON AXIS(1)" & vbCrLf
        LevelName = LevelName & "FROM" & vbCrLf
        LevelName = LevelName & SearchMDX & vbCrLf
        ' Runs on the start level's cube through the Level overload of ExecuteMDX.
        cs = ExecuteMDX(LevelName, StartLevel)

        Dim tmpretcoll As New GarroTix.Strings.StringCollection

        ' Cells are read only when the result has at least one axis and one cell. A Nothing or
        ' empty result returns an empty collection.
        If Not cs Is Nothing AndAlso cs.Axes.Count > 0 AndAlso Not cs.Cells Is Nothing AndAlso cs.Cells.Count > 0 Then

            Try
                For Each c In cs.Cells
                    ' FormattedValue is what gets collected, so the values appear as the server
                    ' formats them. Missing or empty values are left out.
                    If Not c.FormattedValue Is Nothing AndAlso c.FormattedValue <> "" Then
                        tmpretcoll.Add(c.FormattedValue)
                    End If
                Next
            Catch ex As Exception
            End Try
        End If

        Return tmpretcoll

    End Function

    ''' <summary>
    ''' Wraps a name in square brackets unless it already starts with "[" or ends with "]", with the
    ''' two ends checked separately. Example: Sales becomes [Sales], [Sales] stays as it is, and
    ''' Sales] becomes [Sales].
    ''' </summary>
    Private Shared Function NormalizeOlapItemString(ByVal ItemString As String) As String

        Dim strTmpString As String

        strTmpString = ItemString

        If Not Left(ItemString, 1) = "[" Then
            strTmpString = "[" & strTmpString
        End If

        If Not Right(ItemString, 1) = "]" Then
            strTmpString = strTmpString & "]"
        End If

        NormalizeOlapItemString = strTmpString

    End Function

    ''' <summary>
    ''' Doubles every double quote so the value can sit inside a double-quoted MDX string literal.
    ''' Example: 12" Pipe becomes 12"" Pipe. Single quotes are left alone here;
    ''' GetDistinctMemberPropertyValues doubles those itself.
    ''' </summary>
    Private Shared Function EscapeMdxString(ByVal Value As String) As String

        Return Replace(Value, """", """""")

    End Function

    ''' <summary>
    ''' ExecuteMDX retrieves a cellset for the MDX command passed to the routine from the cube of the start level
    ''' of the first search condition.
    ''' </summary>
    ''' <param name="MDXCommand">MDX command to execute and generate cellset</param>
    ''' <param name="SearchConditions">Search conditions whose first start level supplies the cube.</param>
    Private Shared Function ExecuteMDX(ByVal MDXCommand As String, ByRef SearchConditions As LevelSearchConditions) As CellSet

        ' Reaches the cube through the first condition's StartLevel, so that StartLevel must be
        ' set. Any failure in the call propagates to the caller.
        Return SearchConditions.Item(0).StartLevel.Cube.ExecuteCellSet(MDXCommand, Nothing)

    End Function

    ''' <summary>
    ''' Reaches the cube through the first condition's StartHeirarchy, which lets hierarchy searches
    ''' run when StartLevel is Nothing.
    ''' </summary>
    Private Shared Function ExecuteMDXfromHierarchy(ByVal MDXCommand As String, ByRef SearchConditions As LevelSearchConditions) As CellSet

        Return SearchConditions.Item(0).StartHeirarchy.Cube.ExecuteCellSet(MDXCommand, Nothing)

    End Function

    ''' <summary>
    ''' Overload used by GetDistinctMemberPropertyValues; Visual Basic picks it from the Level
    ''' argument type.
    ''' </summary>
    Private Shared Function ExecuteMDX(ByVal MDXCommand As String, ByRef StartLevel As Level) As CellSet

        Return StartLevel.Cube.ExecuteCellSet(MDXCommand, Nothing)

    End Function

    ''' <summary>
    ''' This overload reaches the cube through the Cube property of the Member passed in.
    ''' </summary>
    Private Shared Function ExecuteMDX(ByVal MDXCommand As String, ByRef StartMember As Member) As CellSet

        Return StartMember.Cube.ExecuteCellSet(MDXCommand, Nothing)

    End Function

    ''' <summary>
    ''' The field is Shared and public, so every search and every caller in the process reads and
    ''' writes this single value. The property below reads and writes the same field.
    ''' </summary>
    Public Shared mvarSearchMDXlevelSearch As String = ""
    ''' <summary>
    ''' Sets and returns the underlying MDX used for the search
    ''' </summary>
    Public Shared Property SearchMDXlevelSearch() As String
        Get
            Return LevelSearch.mvarSearchMDXlevelSearch
        End Get
        Set(ByVal value As String)
            LevelSearch.mvarSearchMDXlevelSearch = value
        End Set
    End Property


End Class
