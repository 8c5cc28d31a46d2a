' Shared helpers of CommonRoutines fall into three groups. Private text routines check where a
' word sits against bracket and quote delimiters, rejoin quoted values broken across lines after
' "=", drop blank lines and test "--" markers. Lookups resolve an ADOMD.NET member's LevelName
' through MyCube.LevelFromUniqueName and read the level, hierarchy or dimension from the result.
' Builders emit MDX fragments as pipe-separated tokens joined by ",|". GetStringFromDouble renders
' numbers with a "." decimal point. The helpers share no state, so each call stands alone.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Strings

Partial Public Class CommonRoutines

    ''' <summary>
    ''' Returns True only when the first case-insensitive occurrence of InputWord at or after
    ''' StartPosition lies outside all four delimiter pairs ({}, [], single quotes, double quotes),
    ''' as judged by IsOutsideDelimiters. Later occurrences are never examined, so a word first seen
    ''' inside brackets yields False even if it also appears unbracketed further on. No match, or
    ''' any exception, falls through to the Boolean default False.
    ''' </summary>
    Private Shared Function IsValidWord(ByVal InputString As String, ByVal InputWord As String, Optional ByVal StartPosition As Integer = 1) As Boolean
        Dim pos As Integer
        Try
            ' StartPosition must be strictly below the string length, so a start at the last
            ' character, or an empty InputString, returns False without searching.
            If StartPosition < Len(InputString) Then
                pos = InStr(StartPosition, InputString, InputWord, CompareMethod.Text)
                If pos > 0 Then
                    ' The checks are nested, so the first delimiter pair that encloses the match
                    ' ends the evaluation.
                    If IsOutsideDelimiters(InputString, pos, Len(InputWord), "{", "}") = True Then
                        If IsOutsideDelimiters(InputString, pos, Len(InputWord), "[", "]") = True Then
                            If IsOutsideDelimiters(InputString, pos, Len(InputWord), "'", "'") = True Then
                                If IsOutsideDelimiters(InputString, pos, Len(InputWord), Chr(34), Chr(34)) = True Then
                                    Return True
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' Passes query text through ReplaceIfToken for the and/or keywords, then rejoins quoted
    ''' literals that were broken across lines after an equals sign. The function name doubles as
    ''' the working variable. An exception therefore returns the text produced up to that point, not
    ''' the input.
    ''' </summary>
    Private Shared Function FormatQuotedItems(ByVal InputString As String) As String
        Dim pos As Integer
        Dim posCarriage As Integer
        Dim firstSection As String = ""
        Dim lastSection As String
        Dim replaceString As String
        Dim regExpSearchString As String
        Dim regExpReplaceString As String
        Dim bReplaceString As Boolean
        Try
            FormatQuotedItems = InputString
            If Len(InputString) > 0 Then
                '** Do and/or/and not/or not manipulations
                FormatQuotedItems = ReplaceIfToken(FormatQuotedItems, "and", " AND ", True)
                FormatQuotedItems = ReplaceIfToken(FormatQuotedItems, "and not", " AND NOT ", True)
                FormatQuotedItems = ReplaceIfToken(FormatQuotedItems, "or", " OR ", True)
                FormatQuotedItems = ReplaceIfToken(FormatQuotedItems, "or not", " OR NOT ", True)

                ' Moves an opening single quote that starts the line after "=" up onto the "="
                ' line. This produces the "= '" plus CrLf marker that the loop searches for.
                regExpSearchString = "=" + vbCrLf + "'"
                regExpReplaceString = "= '" + vbCrLf
                bReplaceString = True
                FormatQuotedItems = Replace(FormatQuotedItems, regExpSearchString, regExpReplaceString)
                Do While (bReplaceString)
                    ' The search always restarts at position 1. The loop still advances because
                    ' each rewritten segment loses its line breaks and so no longer contains the
                    ' marker.
                    pos = InStr(1, FormatQuotedItems, regExpReplaceString, vbTextCompare)
                    If pos > 0 Then
                        firstSection = Left(FormatQuotedItems, pos - 1)
                        ' The closing quote is the first single quote followed by CrLf after the
                        ' marker. If none exists the loop stops, leaving that marker and any later
                        ' ones unjoined.
                        posCarriage = InStr(pos + Len(regExpReplaceString), FormatQuotedItems, "'" + vbCrLf, vbTextCompare)
                        If posCarriage = 0 Then Exit Do
                        ' lastSection starts just after the closing quote, so the CrLf that ends
                        ' the literal is kept.
                        lastSection = Mid(FormatQuotedItems, posCarriage + 1)
                        ' Example: "a =" CrLf "'b" CrLf "c'" CrLf "d" becomes "a = '" CrLf "b"
                        ' CrLf "c'" CrLf "d", with pos=3 and posCarriage=12. The segment "= '"
                        ' CrLf "b" CrLf "c'" loses both breaks to give "= 'bc'", so the result is
                        ' "a = 'bc'" CrLf "d". No spaces are inserted where breaks are removed.
                        replaceString = Mid(FormatQuotedItems, pos, posCarriage - pos + 1)
                        replaceString = Replace(replaceString, vbCrLf, "", , , vbTextCompare)
                        FormatQuotedItems = firstSection + replaceString + lastSection
                    Else
                        bReplaceString = False
                    End If
                Loop

                ' Same pass for double-quoted literals, using Chr(34) in place of the single
                ' quote.
                regExpSearchString = "=" + vbCrLf + Chr(34)
                regExpReplaceString = "= " + Chr(34) + vbCrLf
                bReplaceString = True
                FormatQuotedItems = Replace(FormatQuotedItems, regExpSearchString, regExpReplaceString)
                Do While (bReplaceString)
                    pos = InStr(1, FormatQuotedItems, regExpReplaceString, vbTextCompare)
                    If pos > 0 Then
                        firstSection = Left(FormatQuotedItems, pos - 1)
                        posCarriage = InStr(pos + Len(regExpReplaceString), FormatQuotedItems, Chr(34) + vbCrLf, vbTextCompare)
                        If posCarriage = 0 Then Exit Do
                        lastSection = Mid(FormatQuotedItems, posCarriage + 1)
                        replaceString = Mid(FormatQuotedItems, pos, posCarriage - pos + 1)
                        replaceString = Replace(replaceString, vbCrLf, "", , , vbTextCompare)
                        FormatQuotedItems = firstSection + replaceString + lastSection
                    Else
                        bReplaceString = False
                    End If
                Loop
            End If
        Catch ex As Exception
            ' Returns the partially rewritten text held in the function name.
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' Splits on CrLf only and keeps each line whose trimmed text is non-empty, in its original
    ''' untrimmed form. It rejoins them with CrLf and no trailing break, so "a" CrLf " " CrLf "b"
    ''' CrLf gives "a" CrLf "b". A bare CR or LF is not treated as a line end.
    ''' </summary>
    Private Shared Function RemoveEmptyLines(ByVal InputString As String) As String
        Dim index As Integer
        Dim myArray As String()
        Dim ReturnString As String = ""
        Try
            '** Remove empty lines
            myArray = Split(InputString, vbCrLf, -1, CompareMethod.Text)
            For index = LBound(myArray) To UBound(myArray)
                If Trim(myArray(index)) <> "" Then
                    ReturnString = ReturnString + myArray(index) + vbCrLf
                End If
            Next
            ' The last kept line also received a CrLf, so it is stripped here. An all-blank input
            ' leaves ReturnString empty, and nothing is removed.
            If Right(ReturnString, Len(vbCrLf)) = vbCrLf Then
                ReturnString = Left(ReturnString, Len(ReturnString) - Len(vbCrLf))
            End If
            Return ReturnString
        Catch ex As Exception
            Return ReturnString
        End Try
    End Function

    ''' <summary>
    ''' Takes a probe text from InputString and finds the non-blank lines containing it. Returns
    ''' False when any such line, once trimmed, holds MyCheckComment after its first character.
    ''' Returns True when no line matches, or when every matching line lacks the marker or starts
    ''' with it. Any exception returns False.
    ''' </summary>
    Private Shared Function IsValidComment(ByVal InputString As String, ByVal MyStart As Integer, ByVal MyEnd As Integer, Optional ByVal MyCheckComment As String = "--") As Boolean
        Dim index1 As Integer
        Dim index2 As Integer
        Dim myDestination As String()
        Dim reStrComments As StringCollection = New StringCollection()
        Dim buildString As String
        Dim myCommentSet As StringCollection
        Dim foundposition As Integer
        Dim defaultItem As Boolean = False
        Dim defaultIsValidComment As Boolean = True
        Dim defaultcstr As Boolean
        buildString = ""
        myCommentSet = New StringCollection()
        Try
            ' Mid is 1-based, so the probe starts one character before MyStart and is MyEnd -
            ' MyStart long: MyStart=5, MyEnd=9 takes characters 4 to 7. A MyStart of 1, or MyEnd
            ' below MyStart, makes Mid throw, which ends in False. MyEnd equal to MyStart gives an
            ' empty probe that every line contains.
            buildString = Mid(InputString, MyStart - 1, MyEnd - MyStart)

            myDestination = Split(InputString, vbCrLf, , CompareMethod.Text)

            If myDestination Is Nothing = True Then
                Return False
            End If

            If myDestination.Length <= 0 Then
                Return False
            End If

            '-- remove empty lines
            For index1 = myDestination.GetLowerBound(0) To myDestination.GetUpperBound(0)
                If myDestination(index1).Trim() <> "" Then
                    reStrComments.Add(myDestination(index1))
                End If
            Next

            ' Text made only of blank lines counts as valid.
            If reStrComments.Count = 0 Then
                Return True
            End If

            '-- select the lines that hold the text
            For index1 = 0 To reStrComments.Count - 1 Step 1
                ' Contains is an ordinal, case-sensitive match.
                If reStrComments(index1).Contains(buildString) = True Then
                    myCommentSet.Add(reStrComments(index1))
                End If
            Next

            ' If the probe appears on no line, the result is True.
            If myCommentSet.Count = 0 Then
                Return True
            End If

            ' defaultcstr starts True and is ANDed for each matching line. A marker past position
            ' 1 ANDs in defaultItem (False); a missing marker or one at position 1 ANDs in
            ' defaultIsValidComment (True). One such line makes the result False for good. "x = 1
            ' -- note" (marker at 7) gives False, while "-- note" or "x = 1" keeps True.
            defaultcstr = True

            '-- for each line
            For index2 = 0 To myCommentSet.Count - 1 Step 1

                ' The marker search runs on the trimmed line, so indentation never moves a marker
                ' off position 1. The comparison is binary, so it is case-sensitive.
                foundposition = 0

                '-- in the line, find the first occurance of "--" - comment
                foundposition = InStr(1, myCommentSet(index2).Trim(), MyCheckComment, CompareMethod.Binary)

                '-- if it is > 1, then we are in comment mode and not calculating
                If foundposition > 1 Then
                    '-- comment - end
                    defaultcstr = defaultcstr And defaultItem
                Else
                    '-- not in comment
                    defaultcstr = defaultcstr And defaultIsValidComment
                End If
            Next

            Return defaultcstr

        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Resolves the member's LevelName through MyCube.LevelFromUniqueName and returns that level's
    ''' hierarchy unique name. Returns String.Empty when either the level or its hierarchy is
    ''' Nothing. Every GetParent function repeats this lookup on each call.
    ''' </summary>
    Shared Function GetParentHeirarchyUniqueName(ByRef MyCube As Cube, ByRef MyAdomdMember As Microsoft.AnalysisServices.AdomdClient.Member) As String
        Dim myLevel As Level = Nothing
        myLevel = MyCube.LevelFromUniqueName(MyAdomdMember.LevelName)
        If myLevel Is Nothing = True Then
            Return String.Empty
        Else
            If myLevel.Heirarchy Is Nothing = True Then
                Return String.Empty
            Else
                Return myLevel.Heirarchy.UniqueName
            End If
        End If
    End Function

    ''' <summary>
    ''' Same lookup, returning the hierarchy Name, or String.Empty when the level or hierarchy is
    ''' missing.
    ''' </summary>
    Shared Function GetParentHeirarchyName(ByRef MyCube As Cube, ByRef MyAdomdMember As Microsoft.AnalysisServices.AdomdClient.Member) As String
        Dim myLevel As Level = Nothing
        myLevel = MyCube.LevelFromUniqueName(MyAdomdMember.LevelName)
        If myLevel Is Nothing = True Then
            Return String.Empty
        Else
            If myLevel.Heirarchy Is Nothing = True Then
                Return String.Empty
            Else
                Return myLevel.Heirarchy.Name
            End If
        End If
    End Function

    Shared Function GetParentHeirarchyCaption(ByRef MyCube As Cube, ByRef MyAdomdMember As Microsoft.AnalysisServices.AdomdClient.Member) As String
        Dim myLevel As Level = Nothing
        myLevel = MyCube.LevelFromUniqueName(MyAdomdMember.LevelName)
        If myLevel Is Nothing = True Then
            Return String.Empty
        Else
            If myLevel.Heirarchy Is Nothing = True Then
                Return String.Empty
            Else
                ' VB string equality treats Nothing as "", so a missing or empty caption falls
                ' back to the hierarchy Name.
                If myLevel.Heirarchy.Caption = "" Then
                    Return myLevel.Heirarchy.Name
                Else
                    Return myLevel.Heirarchy.Caption
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Returns the level's dimension unique name. The hierarchy must also be present, so a level
    ''' with a dimension but no hierarchy still yields String.Empty.
    ''' </summary>
    Shared Function GetParentDimensionUniqueName(ByRef MyCube As Cube, ByRef MyAdomdMember As Microsoft.AnalysisServices.AdomdClient.Member) As String
        Dim myLevel As Level = Nothing
        myLevel = MyCube.LevelFromUniqueName(MyAdomdMember.LevelName)
        If myLevel Is Nothing = True Then
            Return String.Empty
        Else
            If myLevel.Heirarchy Is Nothing = True Then
                Return String.Empty
            Else
                If myLevel.Dimension Is Nothing = True Then
                    Return String.Empty
                Else
                    Return myLevel.Dimension.UniqueName
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Same checks as GetParentDimensionUniqueName, returning the dimension Name.
    ''' </summary>
    Shared Function GetParentDimensionName(ByRef MyCube As Cube, ByRef MyAdomdMember As Microsoft.AnalysisServices.AdomdClient.Member) As String
        Dim myLevel As Level = Nothing
        myLevel = MyCube.LevelFromUniqueName(MyAdomdMember.LevelName)
        If myLevel Is Nothing = True Then
            Return String.Empty
        Else
            If myLevel.Heirarchy Is Nothing = True Then
                Return String.Empty
            Else
                If myLevel.Dimension Is Nothing = True Then
                    Return String.Empty
                Else
                    Return myLevel.Dimension.Name
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Returns the lookup result unchanged, so callers receive Nothing when the LevelName does not
    ''' resolve.
    ''' </summary>
    Shared Function GetParentLevel(ByRef MyCube As Cube, ByRef MyAdomdMember As Microsoft.AnalysisServices.AdomdClient.Member) As Level
        Dim myLevel As Level = Nothing
        myLevel = MyCube.LevelFromUniqueName(MyAdomdMember.LevelName)
        Return myLevel
    End Function

    ''' <summary>
    ''' Returns Nothing for an unresolved level, otherwise the level's Heirarchy, which may itself
    ''' be Nothing.
    ''' </summary>
    Shared Function GetParentHeirarchy(ByRef MyCube As Cube, ByRef MyAdomdMember As Microsoft.AnalysisServices.AdomdClient.Member) As Heirarchy
        Dim myLevel As Level = Nothing
        myLevel = MyCube.LevelFromUniqueName(MyAdomdMember.LevelName)
        If myLevel Is Nothing = True Then
            Return Nothing
        Else
            Return myLevel.Heirarchy
        End If
    End Function

    ''' <summary>
    ''' Same pattern for the level's Dimension.
    ''' </summary>
    Shared Function GetParentDimension(ByRef MyCube As Cube, ByRef MyAdomdMember As Microsoft.AnalysisServices.AdomdClient.Member) As Dimension
        Dim myLevel As Level = Nothing
        myLevel = MyCube.LevelFromUniqueName(MyAdomdMember.LevelName)
        If myLevel Is Nothing = True Then
            Return Nothing
        Else
            Return myLevel.Dimension
        End If
    End Function

    Shared Function GetParentLevelUniqueName(ByRef MyCube As Cube, ByRef MyAdomdMember As Microsoft.AnalysisServices.AdomdClient.Member) As String
        Dim myLevel As Level = Nothing
        myLevel = MyCube.LevelFromUniqueName(MyAdomdMember.LevelName)
        If myLevel Is Nothing = True Then
            Return String.Empty
        Else
            Return myLevel.UniqueName
        End If
    End Function

    ''' <summary>
    ''' Returns "" when unresolved. An empty caption is returned as is here, with no fallback to the
    ''' name as in GetParentHeirarchyCaption.
    ''' </summary>
    Shared Function GetParentLevelCaption(ByRef MyCube As Cube, ByRef MyAdomdMember As Microsoft.AnalysisServices.AdomdClient.Member) As String
        Dim myLevel As Level = Nothing
        myLevel = MyCube.LevelFromUniqueName(MyAdomdMember.LevelName)
        If myLevel Is Nothing = True Then
            Return ""
        Else
            Return myLevel.Caption
        End If
    End Function

    '** Parent Descendent Relationship
    Shared Function GetHeirarchyCommand(ByRef myMembers As QueryTableCellMembers) As String
        ' Joins member unique names with ",|" and adds a trailing "|", so [A],[B] gives
        ' "[A],|[B]|". Nothing or an empty collection gives String.Empty. The separator test looks
        ' at the accumulated text, so an empty first UniqueName adds no separator before the next
        ' name.
        Dim myMember As QueryTableCellMember
        Dim defaultGetHeirarchyCommand As String = String.Empty
        If (myMembers Is Nothing = True) Then
            Return defaultGetHeirarchyCommand
        End If
        If myMembers.Count <= 0 Then
            Return defaultGetHeirarchyCommand
        End If
        For Each myMember In myMembers
            If defaultGetHeirarchyCommand.Equals(String.Empty) = False Then
                defaultGetHeirarchyCommand += ",|"
            End If
            defaultGetHeirarchyCommand += myMember.UniqueName
        Next
        If defaultGetHeirarchyCommand.Equals(String.Empty) = False Then
            defaultGetHeirarchyCommand += "|"
        End If
        Return defaultGetHeirarchyCommand
    End Function

    ''' <summary>
    ''' Appends each name plus "|", then drops the final pipe and turns every remaining pipe into
    ''' ",|": [A],[B] gives "[A]|[B]|", then "[A],|[B]". Unlike the QueryTableCellMembers overload
    ''' there is no trailing pipe. Any pipe inside a unique name is rewritten too.
    ''' </summary>
    Shared Function GetHeirarchyCommand(ByRef myMdxTableCellMembers As QueryTableParserMembers) As String
        Dim defaultGetHeirarchyCommand As String = ""
        Dim myMdxTableCellMember As QueryTableParserMember
        If (myMdxTableCellMembers Is Nothing = True) Then
            Return defaultGetHeirarchyCommand
        End If
        If myMdxTableCellMembers.Count <= 0 Then
            Return defaultGetHeirarchyCommand
        End If
        For Each myMdxTableCellMember In myMdxTableCellMembers
            defaultGetHeirarchyCommand += myMdxTableCellMember.UniqueName + "|"
        Next
        If Right(defaultGetHeirarchyCommand, 1).Equals("|") = True Then
            defaultGetHeirarchyCommand = Mid(defaultGetHeirarchyCommand, 1, defaultGetHeirarchyCommand.Length - 1)
            defaultGetHeirarchyCommand = Replace(defaultGetHeirarchyCommand, "|", ",|")
        End If
        Return defaultGetHeirarchyCommand
    End Function

    ''' <summary>
    ''' Iterates the collection as ADOMD.NET Member objects and joins their unique names with ",|",
    ''' with no trailing pipe: [A],[B] gives "[A],|[B]".
    ''' </summary>
    Shared Function GetHeirarchyCommand(ByRef myMdxTableCellMembers As QueryAdomdCellMembers) As String
        Dim defaultGetHeirarchyCommand As String = ""
        Dim myAdomdMember As Microsoft.AnalysisServices.AdomdClient.Member
        If (myMdxTableCellMembers Is Nothing = True) Then
            Return defaultGetHeirarchyCommand
        End If
        If myMdxTableCellMembers.Count <= 0 Then
            Return defaultGetHeirarchyCommand
        End If
        For Each myAdomdMember In myMdxTableCellMembers
            If defaultGetHeirarchyCommand <> "" Then
                defaultGetHeirarchyCommand += ",|"
            End If
            defaultGetHeirarchyCommand += myAdomdMember.UniqueName
        Next
        Return defaultGetHeirarchyCommand
    End Function

    '** Self Relationship
    Shared Function GetHeirarchyCommand(ByRef MyCellMembers As QueryTableCellMembers, ByRef MyCellMember As QueryTableCellMember, ByRef MyLevel As Level) As String
        ' Builds the same ",|" list, but each member whose UniqueName equals MyCellMember's
        ' (ordinal, case-sensitive) becomes "Descendants ( member,level,SELF )" with MyLevel's
        ' unique name. Members [A],[B] with cell member [B] and level [L] give "[A],|Descendants (
        ' [B],[L],SELF )". Neither MyCellMember nor MyLevel is checked for Nothing before use.
        Dim defaultGetHeirarchyCommand As String = ""
        Dim myAdomdMember As QueryTableCellMember
        If MyCellMembers Is Nothing = True Then
            Return defaultGetHeirarchyCommand
        End If
        If MyCellMembers.Count <= 0 Then
            Return defaultGetHeirarchyCommand
        End If
        For Each myAdomdMember In MyCellMembers
            If myAdomdMember.UniqueName.Equals(MyCellMember.UniqueName) = True Then
                defaultGetHeirarchyCommand += "Descendants ( " + MyCellMember.UniqueName + "," + MyLevel.UniqueName + ",SELF )" + "|"
            Else
                defaultGetHeirarchyCommand += myAdomdMember.UniqueName + "|"
            End If
        Next
        ' Trimming the final pipe before the rewrite keeps a trailing ",|" out of the output.
        If Right(defaultGetHeirarchyCommand, 1).Equals("|") = True Then
            defaultGetHeirarchyCommand = Mid(defaultGetHeirarchyCommand, 1, defaultGetHeirarchyCommand.Length - 1)
            defaultGetHeirarchyCommand = Replace(defaultGetHeirarchyCommand, "|", ",|")
        End If
        Return defaultGetHeirarchyCommand
    End Function

    ''' <summary>
    ''' Parser-member version of the same Descendants substitution, with identical joining and pipe
    ''' rewriting.
    ''' </summary>
    Shared Function GetHeirarchyCommand(ByRef myCellMembers As QueryTableParserMembers, ByRef MyCellMember As QueryTableParserMember, ByRef MyLevel As Level) As String
        Dim defaultGetHeirarchyCommand As String = ""
        Dim myParserMember As QueryTableParserMember
        If (myCellMembers Is Nothing = True) Then
            Return defaultGetHeirarchyCommand
        End If
        If myCellMembers.Count <= 0 Then
            Return defaultGetHeirarchyCommand
        End If
        For Each myParserMember In myCellMembers
            If myParserMember.UniqueName.Equals(MyCellMember.UniqueName) = True Then
                defaultGetHeirarchyCommand += "Descendants ( " + MyCellMember.UniqueName + "," + MyLevel.UniqueName + ",SELF )" + "|"
            Else
                defaultGetHeirarchyCommand += myParserMember.UniqueName + "|"
            End If
        Next
        If Right(defaultGetHeirarchyCommand, 1).Equals("|") = True Then
            defaultGetHeirarchyCommand = Mid(defaultGetHeirarchyCommand, 1, defaultGetHeirarchyCommand.Length - 1)
            defaultGetHeirarchyCommand = Replace(defaultGetHeirarchyCommand, "|", ",|")
        End If
        Return defaultGetHeirarchyCommand
    End Function

    ''' <summary>
    ''' Drops the last bracketed segment of a member unique name to get its parent's name.
    ''' "[Date].[Year].[2004]" splits on "]" into "[Date", ".[Year", ".[2004" and "". Removing ".["
    ''' and "[" leaves Date, Year and 2004, and joining all but the last gives "[Date].[Year]".
    ''' </summary>
    Shared Function GetParentMemberUniqueName(ByVal MyUniqueName As String) As String
        Dim index1 As Integer
        Dim index2 As Integer
        Dim myArray As String()
        Dim myParent As String()
        Dim parentsArray As StringCollection = New StringCollection()
        Dim uniquename As String
        Dim ReturnString As String
        uniquename = MyUniqueName

        '-- for measure member
        If Right(uniquename, Len(".DATAMEMBER")) = ".DATAMEMBER" Then
            ' A trailing ".DATAMEMBER" (case-sensitive) is cut together with the character before
            ' it, normally the closing bracket. "[Measures].[Sales].DATAMEMBER" becomes
            ' "[Measures].[Sales" and ends up as "[Measures]".
            index1 = InStr(uniquename, ".DATAMEMBER", vbBinaryCompare)
            uniquename = Left(uniquename, index1 - 2)
        End If

        myArray = uniquename.Split(New Char() {"]"c})
        For index1 = myArray.GetLowerBound(0) To myArray.GetUpperBound(0) Step 1
            If myArray(index1) <> "" Then
                myArray(index1) = myArray(index1).Replace(".[", "")
                myArray(index1) = myArray(index1).Replace("[", "")
                myArray(index1) = myArray(index1).Replace("]", "")
                ' After the Replace calls no "]" remains, so this split yields the piece itself,
                ' and each non-empty piece is added once.
                myParent = myArray(index1).Split(New Char() {"]"c})
                If myParent.Length > 0 Then
                    For index2 = myParent.GetLowerBound(0) To myParent.GetUpperBound(0) Step 1
                        If myParent(index2) <> "" Then
                            myParent(index2) = myParent(index2).Replace(".[", "")
                            myParent(index2) = myParent(index2).Replace("[", "")
                            myParent(index2) = myParent(index2).Replace("]", "")
                            parentsArray.Add(myParent(index2))
                        End If
                    Next
                Else
                    parentsArray.Add(myArray(index1))
                End If
            End If
        Next

        If parentsArray.Count > 0 Then
            '-- join back
            ReturnString = ""
            ' The loop stops at Count - 2, dropping the final segment, and each earlier segment
            ' gets "].[" after it. A single segment leaves the loop unrun and returns "[]". An
            ' empty input yields no segments and returns String.Empty.
            For index1 = 0 To parentsArray.Count - 2 Step 1
                If index1 < parentsArray.Count - 2 Then
                    ReturnString += parentsArray(index1) + "].["
                Else
                    ReturnString += parentsArray(index1)
                End If
            Next
            ReturnString = "[" + ReturnString + "]"
            Return ReturnString
        Else
            Return String.Empty
        End If
    End Function

    ''' <summary>
    ''' Keeps only the comma-separated properties that begin, case-insensitively, with one of the
    ''' hierarchy names. Wraps them as "DIMENSION PROPERTIES|p1,|p2|" and appends MyIncludeString
    ''' verbatim. "[Date].[Year].KEY, [Geo].[City].NAME" with hierarchies {"[Date]"} gives
    ''' "DIMENSION PROPERTIES|[Date].[Year].KEY|". Empty or missing inputs, or no match, return "".
    ''' </summary>
    Shared Function GetDimensionPropertyClause(ByVal MyDimensionPropertiesString As String, ByRef MyHeirarchies As CPStrings, Optional ByVal MyIncludeString As String = "") As String
        Dim index1 As Integer
        Dim index2 As Integer
        Dim myArray As String()
        Dim reStrList1 As CPStrings = New CPStrings()
        Dim buildString As String
        Dim reStrList2 As CPStrings
        buildString = ""
        reStrList2 = New CPStrings()

        If MyDimensionPropertiesString Is Nothing = True Then
            Return buildString
        End If
        If MyDimensionPropertiesString = "" Then
            Return buildString
        End If

        If MyHeirarchies Is Nothing = True Then
            Return buildString
        End If
        If MyHeirarchies.Count = 0 Then
            Return buildString
        End If

        myArray = MyDimensionPropertiesString.Split(New Char() {","c})

        If myArray Is Nothing = True Then
            Return buildString
        End If

        If myArray.Length <= 0 Then
            Return buildString
        End If

        '-- remove empty elements
        For index1 = myArray.GetLowerBound(0) To myArray.GetUpperBound(0)
            ' The empty test runs before Trim, so a whitespace-only piece is kept as an empty
            ' string.
            If myArray(index1) <> "" Then
                reStrList1.Add(myArray(index1).Trim())
            End If
        Next

        '-- no sense in going further
        If reStrList1.Count <= 0 Then
            Return buildString
        End If

        ' Hierarchies form the outer loop, so output follows hierarchy order, not property order.
        ' A property that starts with two hierarchy names is passed to Add once for each.
        For index1 = 0 To MyHeirarchies.Count - 1
            For index2 = 0 To reStrList1.Count - 1
                If InStr(reStrList1(index2), MyHeirarchies(index1), CompareMethod.Text) = 1 Then
                    reStrList2.Add(reStrList1(index2))
                End If
            Next
        Next

        If reStrList2.Count <= 0 Then
            Return buildString
        End If

        buildString = ""
        For index1 = 0 To reStrList2.Count - 1 Step 1
            If buildString <> "" Then
                buildString += ",|"
            End If
            buildString += reStrList2(index1)
        Next

        '-- exit
        If buildString = "" Then
            Return buildString
        End If

        buildString = "DIMENSION PROPERTIES|" + buildString + "|"
        If MyIncludeString <> "" Then
            buildString = buildString + MyIncludeString
        End If

        Return buildString

    End Function

    ''' <summary>
    ''' Emits "Extract|(|" + MySet + "|,|" + MyHeirarchy + "|)|", ending in a pipe; "{[A]}" and
    ''' "[H]" give "Extract|(|{[A]}|,|[H]|)|".
    ''' </summary>
    Shared Function GetExtractString(ByRef MySet As String, ByVal MyHeirarchy As String) As String
        Dim defaultGetExtractString As String = String.Empty
        defaultGetExtractString += "Extract|"
        defaultGetExtractString += "(|"
        defaultGetExtractString += MySet + "|"
        defaultGetExtractString += ",|"
        defaultGetExtractString += MyHeirarchy + "|"
        defaultGetExtractString += ")|"
        Return defaultGetExtractString
    End Function

    ''' <summary>
    ''' Formats to two decimals with grouping in the current culture. Then strips group separators
    ''' from the integer part and turns the decimal separator into ".". 1234.5 reads "1,234.50"
    ''' under en-US or "1.234,50" under de-DE, and both become "1234.50". Parentheses are switched
    ''' off, so negatives keep their sign.
    ''' </summary>
    Shared Function GetStringFromDouble(ByVal MyValue As Double) As String
        Dim index As Integer
        Dim mystring As String = ""
        Dim leftString As String = ""
        Dim rightstring As String = ""
        index = 0
        Try
            mystring = FormatNumber(MyValue, 2, TriState.True, TriState.False, TriState.True)
            ' The decimal separator is found with CultureInfo.CurrentCulture, while the
            ' replacements below read Application.CurrentCulture.
            index = InStr(mystring, System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator)
            If index > 0 Then
                leftString = Left(mystring, index - 1)
                rightstring = Mid(mystring, index)
                leftString = Replace(leftString, System.Windows.Forms.Application.CurrentCulture.NumberFormat.NumberGroupSeparator, "")
                rightstring = Replace(rightstring, System.Windows.Forms.Application.CurrentCulture.NumberFormat.NumberDecimalSeparator, ".")
                mystring = leftString + rightstring
            Else
                ' With no decimal separator found, only group separators are removed.
                mystring = Replace(mystring, System.Windows.Forms.Application.CurrentCulture.NumberFormat.NumberGroupSeparator, "")
            End If
        Catch ex As Exception
        End Try
        ' After an exception the value so far is returned, which is "" if FormatNumber itself
        ' failed.
        Return mystring
    End Function

End Class
