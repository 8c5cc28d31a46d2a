' Parses the WITH part of an MDX query into a QueryWithMembers collection, and provides string
' helpers that rewrite MDX text only where a token stands on its own. ExtractWithMembers20051
' normalises the text with OptimizeMdxCommand and splits it at SET, MEMBER, CACHE and CELL
' CALCULATION. It turns each piece into a QueryWithMember that holds a kind, a name and its
' expression text. ReplaceIfToken replaces a token only where IsOutsideDelimiters places it
' outside braces, brackets, quotes and « » pairs and, for word tokens, only where IsValidToken
' accepts the characters on both sides. Extraction and replacement both swallow exceptions and
' keep whatever was built before the failure.
Imports GarroTix.Strings
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server

Partial Public Class CommonRoutines

    ''' <summary>
    ''' Fills MyWithMembers from the WITH text, one item per definition, in the order
    ''' SplitStringByTokens returns the pieces. The collection is created when the caller passes
    ''' Nothing, so after the call the ByRef argument always refers to a collection, even when the
    ''' text is empty or parsing fails.
    ''' </summary>
    Public Shared Sub ExtractWithMembers20051(ByRef MyCube As [GarroTix].Connectors.MSOlap80.AdomdInterop.Server.Cube, ByRef MyWithMembers As QueryWithMembers, ByVal MyWithMdx As String)

        Dim WithMemberExpression As String

        Dim SplittedMdx() As String
        Dim i As Integer

        Dim WithStartIndex As Integer

        Dim tmpMdx As String
        Dim strMDXVar As String
        Dim WithToken() As String

        Dim wmNewItem As QueryWithMember
        Dim TmpStr As String = ""

        ' Any earlier content is discarded, so a call replaces the collection's contents rather
        ' than appending to them.
        If MyWithMembers Is Nothing Then
            MyWithMembers = New QueryWithMembers
        Else
            MyWithMembers.Clear()

        End If

        ' An empty WITH text leaves an empty collection and adds nothing.
        If MyWithMdx = "" Then Exit Sub

        ' Every exception is caught and ignored. A failure in one piece, such as Mid receiving a
        ' start below 1 when a name has no "[", stops the loop. Items added before the failure
        ' remain in MyWithMembers and the caller gets no error.
        Try

            TmpStr = MyWithMdx

            TmpStr = OptimizeMdxCommand(TmpStr)

            ' Tabs become three spaces before the second OptimizeMdxCommand pass, so that pass
            ' sees spaces only.
            tmpMdx = Trim(Replace((TmpStr), Chr(9), "   "))

            TmpStr = OptimizeMdxCommand(tmpMdx)

            WithToken = New String() {"SET", "MEMBER", "CACHE", "CELL CALCULATION"}
            ' Each piece is expected to begin with the keyword it was split at; the If chain below
            ' tests that keyword at position 1.
            SplittedMdx = SplitStringByTokens(TmpStr, WithToken)

            If SplittedMdx Is Nothing = False Then

                If SplittedMdx.Length > 0 Then

                    For i = SplittedMdx.GetLowerBound(0) To SplittedMdx.GetUpperBound(0)
                        ' Pipe characters are stripped from every piece before it is classified or
                        ' stored.
                        SplittedMdx(i) = Replace(SplittedMdx(i), "|", "")
                        SplittedMdx(i) = OptimizeMdxCommand(SplittedMdx(i))
                        Dim bClosePBraked As Boolean = False

                        WithStartIndex = FindMDXTokenPosition(SplittedMdx(i), "AS", 1L, True, False)

                        If SplittedMdx(i).Length > 0 Then

                            ' Case-insensitive test that the piece starts with MEMBER. Because
                            ' MEMBER is tested first, a piece starting with another keyword only
                            ' reaches the later branches when it does not start with MEMBER.
                            If InStr(SplittedMdx(i), "MEMBER", CompareMethod.Text) = 1 Then

                                TmpStr = ""
                                Dim bTokenFound As Boolean = True
                                ' The comparison with True makes this simply "contains CASE". The
                                ' ElseIf below likewise means "contains an apostrophe", so a CASE
                                ' definition takes precedence over a quoted one.
                                If bTokenFound = (InStr((SplittedMdx(i).ToUpper), "CASE", CompareMethod.Text) > 0) Then

                                    Dim UpperString As String = SplittedMdx(i).ToUpper
                                    ' The substring skips the first character and runs up to the
                                    ' start of CASE. For "MEMBER [M].[X] AS CASE" CASE is at 19,
                                    ' which gives "EMBER [M].[X] AS CA".
                                    WithMemberExpression = UpperString.Substring(1, InStr((UpperString), "CASE", CompareMethod.Text))

                                    If WithMemberExpression = "" = False Then
                                        strMDXVar = ""
                                        ' The name runs from the character before the first "[" to
                                        ' the last "]". In "EMBER [M].[X] AS CA" the first "[" is
                                        ' at 7 and the last "]" at 13, so Mid(6, 13+2-7=8) gives "
                                        ' [M].[X]" and Trim gives "[M].[X]".
                                        strMDXVar = Mid(WithMemberExpression, InStr(WithMemberExpression, "[") - 1, InStrRev(WithMemberExpression, "]") + 2 - InStr(WithMemberExpression, "["))

                                        ' A match on [Measures] stores the item as a measure;
                                        ' anything else is stored as a plain member. Name and
                                        ' UniqueName receive the same text.
                                        If WithMemberExpression.Contains("[Measures]") Then

                                            wmNewItem = New QueryWithMember

                                            wmNewItem.QueryWithType = QueryWithTypeEnum.QWT_MEASURE
                                            wmNewItem.Name = strMDXVar.Trim
                                            wmNewItem.UniqueName = strMDXVar.Trim
                                            wmNewItem.Expression = SplittedMdx(i).Trim

                                            ' The position of the reversed "END" in the reversed
                                            ' text counts the characters after the last END, plus
                                            ' one. For a piece ending "END," the position is 2, so
                                            ' Length-2+1 keeps everything but the trailing comma.
                                            ' If END is absent the position is 0 and Mid returns
                                            ' the whole piece.
                                            If InStr(StrReverse(UpperString.Trim), StrReverse("END"), CompareMethod.Text) <> 1 Then
                                                wmNewItem.Expression = Mid(SplittedMdx(i), 1, SplittedMdx(i).Length - InStr(StrReverse(UpperString.Trim), StrReverse("END"), CompareMethod.Text) + 1)
                                            ElseIf InStr(StrReverse(UpperString.Trim), StrReverse("END"), CompareMethod.Text) = 1 Then
                                                ' A piece that already ends in END is kept whole,
                                                ' untrimmed.
                                                wmNewItem.Expression = Mid(SplittedMdx(i), 1, SplittedMdx(i).Length)
                                            ElseIf InStr(StrReverse(SplittedMdx(i).Trim), "'", CompareMethod.Text) <> 1 Then
                                                wmNewItem.Expression = Mid(SplittedMdx(i), 1, SplittedMdx(i).Length - InStr(StrReverse(SplittedMdx(i).Trim), "'", CompareMethod.Text) + 1)
                                            End If

                                            ' The second argument is passed as True for every kind
                                            ' of item added here.
                                            MyWithMembers.Add(wmNewItem, True)
                                        Else
                                            wmNewItem = New QueryWithMember

                                            wmNewItem.QueryWithType = QueryWithTypeEnum.QWT_MEMBER
                                            wmNewItem.Name = strMDXVar.Trim
                                            wmNewItem.UniqueName = strMDXVar.Trim
                                            wmNewItem.Expression = SplittedMdx(i).Trim

                                            If InStr(StrReverse(UpperString.Trim), StrReverse("END"), CompareMethod.Text) <> 1 Then
                                                wmNewItem.Expression = Mid(SplittedMdx(i), 1, SplittedMdx(i).Length - InStr(StrReverse(UpperString.Trim), StrReverse("END"), CompareMethod.Text) + 1)
                                            ElseIf InStr(StrReverse(UpperString.Trim), StrReverse("END"), CompareMethod.Text) = 1 Then
                                                wmNewItem.Expression = Mid(SplittedMdx(i), 1, SplittedMdx(i).Length)
                                            ElseIf InStr(StrReverse(SplittedMdx(i).Trim), "'", CompareMethod.Text) <> 1 Then
                                                wmNewItem.Expression = Mid(SplittedMdx(i), 1, SplittedMdx(i).Length - InStr(StrReverse(SplittedMdx(i).Trim), "'", CompareMethod.Text) + 1)
                                            End If

                                            MyWithMembers.Add(wmNewItem, True)
                                        End If
                                    End If
                                ElseIf bTokenFound = (InStr(SplittedMdx(i), "'", CompareMethod.Text) > 0) Then

                                    ' For a quoted definition the name is looked for only up to
                                    ' the first apostrophe. A name placed after that quote is
                                    ' therefore not found.
                                    WithMemberExpression = SplittedMdx(i).Substring(1, InStr(SplittedMdx(i), "'", CompareMethod.Text))
                                    If WithMemberExpression = "" = False Then
                                        strMDXVar = ""
                                        strMDXVar = Mid(WithMemberExpression, InStr(WithMemberExpression, "[") - 1, InStrRev(WithMemberExpression, "]") + 2 - InStr(WithMemberExpression, "["))

                                        If WithMemberExpression.Contains("[Measures]") Then

                                            wmNewItem = New QueryWithMember

                                            wmNewItem.QueryWithType = QueryWithTypeEnum.QWT_MEASURE
                                            wmNewItem.Name = strMDXVar.Trim
                                            wmNewItem.UniqueName = strMDXVar.Trim
                                            wmNewItem.Expression = SplittedMdx(i).Trim

                                            ' The expression is cut after the last apostrophe. A
                                            ' trailing ", FORMAT" gives reversed position 9 and
                                            ' drops 8 characters; an expression already ending in
                                            ' a quote is left trimmed and whole.
                                            If InStr(StrReverse(SplittedMdx(i).Trim), "'", CompareMethod.Text) <> 1 Then
                                                wmNewItem.Expression = Mid(SplittedMdx(i), 1, SplittedMdx(i).Length - InStr(StrReverse(SplittedMdx(i).Trim), "'", CompareMethod.Text) + 1)
                                            End If
                                            MyWithMembers.Add(wmNewItem, True)
                                        Else
                                            wmNewItem = New QueryWithMember

                                            wmNewItem.QueryWithType = QueryWithTypeEnum.QWT_MEMBER
                                            wmNewItem.Name = strMDXVar.Trim
                                            wmNewItem.UniqueName = strMDXVar.Trim
                                            wmNewItem.Expression = SplittedMdx(i).Trim
                                            If InStr(StrReverse(SplittedMdx(i).Trim), "'", CompareMethod.Text) <> 1 Then
                                                wmNewItem.Expression = Mid(SplittedMdx(i), 1, SplittedMdx(i).Length - InStr(StrReverse(SplittedMdx(i).Trim), "'", CompareMethod.Text) + 1)
                                            End If

                                            MyWithMembers.Add(wmNewItem, True)
                                        End If
                                    End If
                                End If
                            ElseIf InStr(SplittedMdx(i), "SET", CompareMethod.Text) = 1 Then
                                ' A SET piece takes its name from the text up to the first "]".
                                ' For "SET [S] AS {...}" the window is "ET [S] ", so the name is
                                ' "[S]" and the whole trimmed piece becomes the expression.
                                TmpStr = ""
                                Dim tokenFound As Boolean = True
                                If tokenFound = (InStr(SplittedMdx(i), "[", CompareMethod.Text) > 0) Then

                                    WithMemberExpression = SplittedMdx(i).Substring(1, InStr(SplittedMdx(i), "]", CompareMethod.Text))
                                    If WithMemberExpression = "" = False Then
                                        strMDXVar = ""
                                        strMDXVar = Mid(WithMemberExpression, InStr(WithMemberExpression, "[") - 1, InStrRev(WithMemberExpression, "]") + 2 - InStr(WithMemberExpression, "["))

                                        wmNewItem = New QueryWithMember

                                        wmNewItem.QueryWithType = QueryWithTypeEnum.QWT_SET
                                        wmNewItem.Name = strMDXVar.Trim
                                        wmNewItem.UniqueName = strMDXVar.Trim
                                        wmNewItem.Expression = SplittedMdx(i).Trim

                                        MyWithMembers.Add(wmNewItem, True)
                                    End If


                                ElseIf tokenFound = (InStr(SplittedMdx(i), "'", CompareMethod.Text) > 0) Then

                                    ' A SET without any bracket falls back to the apostrophe rule
                                    ' used for quoted members, including the cut after the last
                                    ' quote.
                                    WithMemberExpression = SplittedMdx(i).Substring(1, InStr(SplittedMdx(i), "'", CompareMethod.Text))
                                    If WithMemberExpression = "" = False Then
                                        strMDXVar = ""
                                        strMDXVar = Mid(WithMemberExpression, InStr(WithMemberExpression, "[") - 1, InStrRev(WithMemberExpression, "]") + 2 - InStr(WithMemberExpression, "["))

                                        wmNewItem = New QueryWithMember

                                        wmNewItem.QueryWithType = QueryWithTypeEnum.QWT_SET
                                        wmNewItem.Name = strMDXVar.Trim
                                        wmNewItem.UniqueName = strMDXVar.Trim
                                        wmNewItem.Expression = SplittedMdx(i).Trim
                                        If InStr(StrReverse(SplittedMdx(i).Trim), "'", CompareMethod.Text) <> 1 Then
                                            wmNewItem.Expression = Mid(SplittedMdx(i), 1, SplittedMdx(i).Length - InStr(StrReverse(SplittedMdx(i).Trim), "'", CompareMethod.Text) + 1)
                                        End If

                                        MyWithMembers.Add(wmNewItem, True)
                                    End If


                                End If
                            ElseIf InStr(SplittedMdx(i), "CACHE", CompareMethod.Text) = 1 Then
                                ' CACHE definitions have no name to parse, so a generated GUID
                                ' string is used as both Name and UniqueName. The expression is
                                ' the untrimmed piece.
                                wmNewItem = New QueryWithMember

                                wmNewItem.QueryWithType = QueryWithTypeEnum.QWT_CACHE
                                wmNewItem.Name = GuidHelper.GetGUID(False, True)
                                wmNewItem.UniqueName = wmNewItem.Name
                                wmNewItem.Expression = SplittedMdx(i)

                                MyWithMembers.Add(wmNewItem, True)
                            ElseIf InStr(SplittedMdx(i), "CELL CALCULATION", CompareMethod.Text) = 1 Then
                                ' CELL CALCULATION pieces are handled like CACHE: a generated name
                                ' and the raw piece as the expression.
                                wmNewItem = New QueryWithMember

                                wmNewItem.QueryWithType = QueryWithTypeEnum.QWT_CELL_CALCULATION
                                wmNewItem.Name = GuidHelper.GetGUID(False, True)
                                wmNewItem.UniqueName = wmNewItem.Name
                                wmNewItem.Expression = SplittedMdx(i)

                                MyWithMembers.Add(wmNewItem, True)
                            End If


                        End If
                    Next

                End If

            End If

        Catch ex As Exception
        End Try
    End Sub


    ''' <summary>
    ''' Collapses every run of a repeated token into one copy by replacing doubled tokens until
    ''' InStr finds no doubled token left. With a space token, "a   b" becomes "a  b" after the
    ''' first pass, because Replace works on non-overlapping pairs, and "a b" after the second.
    ''' </summary>
    Private Shared Function StripMultipleTokens(ByVal InputString As String, ByVal TokenToStrip As String) As String


        Dim TmpString As String
        Dim ReturnedString As String
        Dim CurrentToken As Integer

        TmpString = InputString
        CurrentToken = InStr(1, TmpString, TokenToStrip & TokenToStrip, CompareMethod.Text)

        Do While CurrentToken > 0

            TmpString = Replace(TmpString, TokenToStrip & TokenToStrip, TokenToStrip)

            CurrentToken = InStr(1, TmpString, TokenToStrip & TokenToStrip, CompareMethod.Text)

        Loop

        ReturnedString = TmpString

        Return ReturnedString

    End Function 'StripMultipleTokens


    ''' <summary>
    ''' Replaces each standalone occurrence of TokenToFind, found case-insensitively, with
    ''' TokenToReplace, upper-cased by default. An occurrence inside {}, [], quotes or « » is left
    ''' alone. For "(" and ")" the neighbour must not be a double quote; any other token needs a
    ''' separator on both sides.
    ''' </summary>
    Private Shared Function ReplaceIfToken(ByVal InputString As String, ByVal TokenToFind As String, ByVal TokenToReplace As String, Optional ByVal ReplaceToUppercase As Boolean = True) As String

        Dim TmpString As String = ""
        Dim CurrentToken As Integer
        Dim LeftChar As String = ""

        Try


            TmpString = InputString
            CurrentToken = InStr(1, TmpString, TokenToFind, CompareMethod.Text)

            If CurrentToken > 0 Then

                ' CurrentToken is a 1-based position in TmpString. It is moved after each splice
                ' so that the search further below resumes near the end of the replaced text.
                Do While CurrentToken > 0 And CurrentToken <= Len(TmpString)

                    ' The four delimiter checks are nested, so a token is replaced only when it
                    ' passes all of them.
                    If IsOutsideDelimiters(TmpString, CurrentToken, Len(TokenToFind), "{", "}") Then
                        If IsOutsideDelimiters(TmpString, CurrentToken, Len(TokenToFind), "[", "]") Then
                            If IsOutsideDelimiters(TmpString, CurrentToken, Len(TokenToFind), "'", "'") Then
                                If IsOutsideDelimiters(TmpString, CurrentToken, Len(TokenToFind), """", """") Then
                                    ' At position 1 there is no preceding character, so the
                                    ' token's own first character is what gets tested as its left
                                    ' neighbour.
                                    If CurrentToken = 1 Then
                                        LeftChar = Left(TmpString, 1)
                                    Else
                                        LeftChar = Mid(TmpString, CurrentToken - 1, 1)
                                    End If
                                    ' For an opening parenthesis the character after the token is
                                    ' checked, so "(" directly before a double quote is kept.
                                    If TokenToFind = "(" Then
                                        LeftChar = Mid(TmpString, CurrentToken + Len(TokenToFind), 1)

                                        If LeftChar <> """" Then
                                            If ReplaceToUppercase Then
                                                ' Splice: the text before the match, the
                                                ' replacement, then the text after the match. Moving
                                                ' CurrentToken by the length difference keeps the
                                                ' next search from landing at the replaced position
                                                ' again.
                                                TmpString = Left(TmpString, CurrentToken - 1) & UCase(TokenToReplace) & Mid(TmpString, CurrentToken + Len(TokenToFind))
                                                CurrentToken = CurrentToken + Len(TokenToReplace) - Len(TokenToFind)
                                            Else
                                                TmpString = Left(TmpString, CurrentToken - 1) & TokenToReplace & Mid(TmpString, CurrentToken + Len(TokenToFind))
                                                CurrentToken = CurrentToken + Len(TokenToReplace) - Len(TokenToFind)
                                            End If
                                        End If
                                    ElseIf TokenToFind = ")" Then

                                        ' For a closing parenthesis the character before it is
                                        ' checked, so ")" directly after a double quote is kept.
                                        If LeftChar <> """" Then
                                            If ReplaceToUppercase Then
                                                TmpString = Left(TmpString, CurrentToken - 1) & UCase(TokenToReplace) & Mid(TmpString, CurrentToken + Len(TokenToFind))
                                                CurrentToken = CurrentToken + Len(TokenToReplace) - Len(TokenToFind)
                                            Else
                                                TmpString = Left(TmpString, CurrentToken - 1) & TokenToReplace & Mid(TmpString, CurrentToken + Len(TokenToFind))
                                                CurrentToken = CurrentToken + Len(TokenToReplace) - Len(TokenToFind)
                                            End If
                                        End If
                                    Else
                                        ' Word tokens need a separator on each side. "and" in "a
                                        ' and b" is preceded and followed by spaces, so it becomes
                                        ' "AND". In "x.and" the "." is rejected and nothing
                                        ' changes. At the very end of the string Mid returns "",
                                        ' which IsValidToken rejects, so a final word is not
                                        ' replaced.
                                        If IsValidToken(LeftChar, True, False, True, True, True, False) Then

                                            LeftChar = Mid(TmpString, CurrentToken + Len(TokenToFind), 1)
                                            If IsValidToken(LeftChar, True, False, True, True, True, False) Then

                                                If ReplaceToUppercase Then
                                                    TmpString = Left(TmpString, CurrentToken - 1) & UCase(TokenToReplace) & Mid(TmpString, CurrentToken + Len(TokenToFind))
                                                    CurrentToken = CurrentToken + Len(TokenToReplace) - Len(TokenToFind)
                                                Else
                                                    TmpString = Left(TmpString, CurrentToken - 1) & TokenToReplace & Mid(TmpString, CurrentToken + Len(TokenToFind))
                                                    CurrentToken = CurrentToken + Len(TokenToReplace) - Len(TokenToFind)
                                                End If
                                            End If
                                        End If

                                    End If
                                End If
                            End If
                        End If
                    End If
                    ' The search continues one character past CurrentToken whether or not a
                    ' replacement was made.
                    CurrentToken = InStr(CurrentToken + 1, TmpString, TokenToFind, CompareMethod.Text)

                Loop
            End If

        Catch ex As Exception
        End Try
        ' After an exception the partly rewritten text is returned, not the input.
        Return TmpString
    End Function 'ReplaceIfToken

    ''' <summary>
    ''' Decides whether the token occupying StartPosition..StartPosition+TargetLength-1 lies outside
    ''' a delimiter pair. It compares the CountTokens results for the opening and the closing
    ''' delimiter over the prefix ending at the token's last character. In "{a, b}" the token "b" at
    ''' 5 sees the prefix "{a, b", which has one "{" and no "}", so the result is False.
    ''' </summary>
    Private Shared Function IsOutsideDelimiters(ByVal InputString As String, _
      ByVal StartPosition As Integer, ByVal TargetLength As Integer, _
      ByVal TokenLeft As String, ByVal TokenRight As String) As Boolean


        Dim returnValue As Boolean = False
        Dim IsInnerTokenLeft As Integer
        Dim IsInnerTokenRight As Integer

        ' The prefix includes the token itself, so a token that is a delimiter takes part in its
        ' own count.
        IsInnerTokenLeft = CountTokens(Left(InputString, StartPosition + TargetLength - 1), TokenLeft)
        IsInnerTokenRight = CountTokens(Left(InputString, StartPosition + TargetLength - 1), TokenRight)

        If IsInnerTokenLeft = IsInnerTokenRight Then


            'Added on 23/06/2008
            IsInnerTokenLeft = CountTokens(Left(InputString, StartPosition + TargetLength - 1), "«")
            ' Even when the requested pair balances, an unbalanced « » pair in the same prefix
            ' also makes the result False.
            IsInnerTokenRight = CountTokens(Left(InputString, StartPosition + TargetLength - 1), "»")

            If IsInnerTokenLeft = IsInnerTokenRight Then

                'Added on 09-12-2008
                'Noticed when some FUnctions are starte using double quotes like FIRST(LASTPERIOD(...))
                IsInnerTokenLeft = CountTokens(Left(InputString, StartPosition + TargetLength - 1), """")
                IsInnerTokenRight = CountTokens(Left(InputString, StartPosition + TargetLength - 1), """")

                ' Only when every compared pair of counts is equal does the result become True;
                ' otherwise it stays False.
                If IsInnerTokenLeft = IsInnerTokenRight Then

                    returnValue = True

                End If

            End If
        End If

        Return returnValue

    End Function 'IsOutsideDelimiters


    ''' <summary>
    ''' Tells whether a single-character string is a separator that may surround a token. Whitespace
    ''' (CR, LF, CRLF, tab, space), "|" and "'" are always accepted. Comma, ".", parentheses, square
    ''' brackets, braces and double quote are accepted only when their flag is True. An empty string
    ''' or any other text returns False.
    ''' </summary>
    Private Shared Function IsValidToken(ByVal InputToken As String, Optional ByVal AllowCommaSeparator As Boolean = True, Optional ByVal AllowPointSeparator As Boolean = True, _
      Optional ByVal AllowParenthesis As Boolean = True, Optional ByVal AllowSquareBrackets As Boolean = True, _
      Optional ByVal AllowSetBrackets As Boolean = True, Optional ByVal AllowDoubleQuotes As Boolean = True) As Boolean


        Dim result As Boolean = False

        ' result only ever becomes True through an equality, so at most one comparison can set it.
        ' Clearing the result for a disallowed character therefore just keeps that character
        ' rejected.
        result = result Or (InputToken = vbCrLf)
        result = result Or (InputToken = vbCr)
        result = result Or (InputToken = vbLf)
        result = result Or (InputToken = vbTab)
        result = result Or (InputToken = " ")
        result = result Or (InputToken = "|")
        result = result Or (InputToken = "'")

        If AllowCommaSeparator Then
            result = result Or (InputToken = ",")
        Else
            ' With the flags used by ReplaceIfToken (comma, parentheses, square brackets and
            ' braces allowed), "." and the double quote are rejected here and below.
            result = result And (InputToken <> ",")
        End If

        If AllowPointSeparator Then
            result = result Or (InputToken = ".")
        Else
            result = result And (InputToken <> ".")
        End If

        If AllowParenthesis Then
            result = result Or (InputToken = "(")
            result = result Or (InputToken = ")")
        Else
            result = result And (InputToken <> "(")
            result = result And (InputToken <> ")")
        End If

        If AllowSquareBrackets Then
            result = result Or (InputToken = "[")
            result = result Or (InputToken = "]")
        Else
            result = result And (InputToken <> "[")
            result = result And (InputToken <> "]")
        End If

        If AllowSetBrackets Then
            result = result Or (InputToken = "{")
            result = result Or (InputToken = "}")
        Else
            result = result And (InputToken <> "{")
            result = result And (InputToken <> "}")
        End If

        If AllowDoubleQuotes Then
            result = result Or (InputToken = """")
        Else
            result = result And (InputToken <> """")
        End If

        ' For example, "," with AllowCommaSeparator True returns True, and "." with
        ' AllowPointSeparator False returns False.
        Return result

    End Function

End Class
