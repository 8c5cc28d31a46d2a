' Helpers the connector uses to take apart MDX text and member unique names, plus three lookups
' that ask the server. SplitStringByTokens finds every occurrence of the given MDX tokens and
' records each position and token in a two-column array whose rows and columns start at 1.
' BubbleSort2DimensionalArray then orders those rows by position, and SplitStringByTokens cuts the
' command into one "token text" string per occurrence. GetMemberDimensionName,
' GetMemberHierarchyName and GetMemberUniqueName each build a one-cell query around a calculated
' measure, run it through a cube and read back the single cell. On one specific error number, the
' first two instead parse the name text with GetMemberDimensionNameFromMemberName. The remaining
' routines are standalone string and type checks.
#Region " Imports "

Imports GarroTix.Connectors.MSOlap80.ErrorInfo

Imports Microsoft.AnalysisServices.AdomdClient

#End Region

Partial Public Class CommonRoutines


    ''' <summary>
    ''' Splits an MDX command into clauses, one starting at each occurrence of a token from
    ''' TokensToFind, in text order. It searches twice: the first pass only counts matches so the
    ''' array can be sized, and the second pass fills it. Returns Nothing when no token is found or
    ''' on any error. Example: "SELECT a FROM b WHERE c" with tokens found at 1, 10 and 17 gives
    ''' {"SELECT a", "FROM b", "WHERE c"}.
    ''' </summary>
    Public Shared Function SplitStringByTokens(ByVal StringToSplit As String, ByRef TokensToFind As String()) As String()

        Dim TokenTextStartPosition As Integer
        Dim TokenNumbers As Integer
        Dim MdxToken As Integer
        Dim Length As Integer
        Dim SplittedString() As String
        Dim FoundTokens() As Integer
        Dim FoundTokensSize() As Integer
        Dim FoundTokensArray As Array
        Try
            TokenNumbers = 0
            TokenTextStartPosition = 1
            StringToSplit = Trim(StringToSplit)
            ' Both the trim and OptimizeMdxCommand run before any search, so every stored position
            ' refers to this rewritten text, not to the caller's string.
            StringToSplit = OptimizeMdxCommand(StringToSplit)
            ' calculate number of tokens
            For MdxToken = TokensToFind.GetLowerBound(0) To TokensToFind.GetUpperBound(0)
                TokenTextStartPosition = 1
                ' A result of 0 ends the search for this token; other results are used below as
                ' 1-based indexes for Mid.
                TokenTextStartPosition = FindMDXTokenPosition(StringToSplit, TokensToFind(MdxToken), TokenTextStartPosition, True, False)
                Do While TokenTextStartPosition > 0
                    TokenNumbers = TokenNumbers + 1
                    ' Jumping past the whole token stops a match from being counted twice, and
                    ' overlapping matches are not found.
                    TokenTextStartPosition = TokenTextStartPosition + Len(TokensToFind(MdxToken))
                    TokenTextStartPosition = FindMDXTokenPosition(StringToSplit, TokensToFind(MdxToken), TokenTextStartPosition, True, False)
                Loop
            Next
            'calculate array dimension
            FoundTokensSize = New Integer() {TokenNumbers, 2}
            FoundTokens = New Integer() {1, 1}
            ' Column 1 holds the position and column 2 the token text, one row per match. With no
            ' matches the array has zero rows; the sort then does nothing and the method returns
            ' Nothing.
            FoundTokensArray = Array.CreateInstance(GetType(System.Object), FoundTokensSize, FoundTokens)
            TokenNumbers = 0

            ' This pass must find exactly the matches the counting pass found; one more would
            ' write past the last row, and the catch would return Nothing.
            For MdxToken = TokensToFind.GetLowerBound(0) To TokensToFind.GetUpperBound(0)
                TokenTextStartPosition = 1
                TokenTextStartPosition = FindMDXTokenPosition(StringToSplit, TokensToFind(MdxToken), TokenTextStartPosition, True, False)
                Do While TokenTextStartPosition > 0
                    TokenNumbers = TokenNumbers + 1
                    FoundTokensArray.SetValue(TokenTextStartPosition, TokenNumbers, 1)
                    FoundTokensArray.SetValue(TokensToFind(MdxToken), TokenNumbers, 2)
                    TokenTextStartPosition = TokenTextStartPosition + Len(TokensToFind(MdxToken))
                    TokenTextStartPosition = FindMDXTokenPosition(StringToSplit, TokensToFind(MdxToken), TokenTextStartPosition, True, False)
                Loop
            Next
            If Not FoundTokensArray Is Nothing Then
                ' order array on first column (Token position)
                BubbleSort2DimensionalArray(FoundTokensArray)

                If Not FoundTokensArray Is Nothing Then
                    ' now build the string array
                    TokenTextStartPosition = 1
                    ' UBound of the first dimension equals the match count, so the result gets one
                    ' 0-based slot per row, and row r goes to slot r-1.
                    ReDim SplittedString(UBound(FoundTokensArray) - 1)
                    For MdxToken = FoundTokensArray.GetLowerBound(0) To FoundTokensArray.GetUpperBound(0)
                        Length = 0
                        ' With a single match, everything after the token becomes its clause.
                        If MdxToken = 1 AndAlso FoundTokensArray.GetUpperBound(0) = 1 Then

                            TokenTextStartPosition = CInt(FoundTokensArray.GetValue(MdxToken, 1)) + Len(FoundTokensArray.GetValue(MdxToken, 2))
                            SplittedString.SetValue(CStr(FoundTokensArray.GetValue(MdxToken, 2)) + " " + Trim(Mid(StringToSplit, TokenTextStartPosition)), MdxToken - 1)

                        ElseIf MdxToken = 1 And FoundTokensArray.GetUpperBound(0) > 1 Then

                            ' First of several matches: the text runs from the end of the token to
                            ' one character before the next token. In the example, start 7 and
                            ' length 10-1-(6+1)=2 give " a", which is trimmed to "a".
                            TokenTextStartPosition = CInt(FoundTokensArray.GetValue(MdxToken, 1)) + Len(FoundTokensArray.GetValue(MdxToken, 2))
                            Length = CInt(FoundTokensArray.GetValue(MdxToken + 1, 1)) - CInt(FoundTokensArray.GetValue(MdxToken, 1)) - (Len(FoundTokensArray.GetValue(MdxToken, 2)) + 1)
                            SplittedString.SetValue(CStr(FoundTokensArray.GetValue(MdxToken, 2)) + " " + Trim(Mid(StringToSplit, TokenTextStartPosition, Length)), MdxToken - 1)

                        ElseIf MdxToken > 1 And MdxToken < FoundTokensArray.GetUpperBound(0) Then

                            ' Middle rows take everything between the end of this token and the
                            ' start of the next one. FROM at 10 and WHERE at 17 give start 14 and
                            ' length 3, which is " b ".
                            TokenTextStartPosition = CInt(FoundTokensArray.GetValue(MdxToken, 1)) + Len(FoundTokensArray.GetValue(MdxToken, 2))
                            Length = CInt(FoundTokensArray.GetValue(MdxToken + 1, 1)) - TokenTextStartPosition
                            SplittedString.SetValue(CStr(FoundTokensArray.GetValue(MdxToken, 2)) + " " + Trim(Mid(StringToSplit, TokenTextStartPosition, Length)), MdxToken - 1)

                        Else

                            ' Last row: the text runs from one character after the token to the
                            ' end of the string. WHERE at 17 gives start 17+5+1=23, which is "c".
                            SplittedString.SetValue(CStr(FoundTokensArray.GetValue(MdxToken, 2)) + " " + Trim(Mid(StringToSplit, CInt(FoundTokensArray.GetValue(MdxToken, 1)) + Len(FoundTokensArray.GetValue(MdxToken, 2)) + 1)), MdxToken - 1)

                        End If
                    Next
                End If

            End If

            If SplittedString Is Nothing Then
                Return Nothing
            End If
            If SplittedString.Length <= 0 Then
                Return Nothing
            Else
                Return SplittedString
            End If

        Catch ex As Exception
        End Try

        Return Nothing

    End Function

    ''' <summary>
    ''' Sorts the rows of a two-dimensional array in place, moving columns 1 and 2 of a row
    ''' together. It compares column 1 by default, or column 2, as integers through CInt. Column
    ''' indices are fixed at 1 and 2, and the row loop compares row r with r+1 up to MyLastElement,
    ''' which fits arrays whose first dimension starts at 1, as SplitStringByTokens builds them.
    ''' MySortDescending flips each comparison through Xor.
    ''' </summary>
    Public Shared Sub BubbleSort2DimensionalArray(ByVal MyArrayToSort As System.Array, Optional ByVal MySortOnFirstIndex As Boolean = True, Optional ByVal MyLastElement As Integer = -1, Optional ByVal MySortDescending As Boolean = False)

        Dim RowIndex As Integer
        Dim Temp As Object = Nothing
        Dim Temp2 As Object = Nothing
        Dim SwapBound As Integer
        Dim UboundEqual As Integer
        Dim CompareValue As Integer

        ' A value of 0 or less means sort all rows, using the row count, for example 3 for rows 1
        ' to 3.
        If MyLastElement <= 0 Then
            MyLastElement = UBound(MyArrayToSort, 1) - LBound(MyArrayToSort, 1) + 1
        End If

        If MySortOnFirstIndex Then
            SwapBound = MyLastElement
            ' SwapBound keeps the row of the last swap in a pass; rows after it are already in
            ' order, so the next pass stops one row earlier. A pass without a swap leaves it at 0
            ' and ends the sort. Example with positions 17, 1, 10: pass one swaps at rows 1 and 2,
            ' giving 1, 10, 17 with SwapBound 2; pass two checks row 1 only, swaps nothing and
            ' ends.
            Do
                UboundEqual = SwapBound - 1
                SwapBound = 0
                For RowIndex = LBound(MyArrayToSort, 1) To UboundEqual
                    ' Both columns are saved first because row r is overwritten with row r+1
                    ' before row r+1 receives the old values.
                    Temp = MyArrayToSort.GetValue(RowIndex, 1)
                    Temp2 = MyArrayToSort.GetValue(RowIndex, 2)
                    ' The Boolean result is stored in an Integer, where True becomes -1, and the
                    ' If below treats any nonzero value as true.
                    CompareValue = CInt(Temp) > CInt(MyArrayToSort.GetValue(RowIndex + 1, 1)) Xor MySortDescending
                    If CompareValue Then
                        MyArrayToSort.SetValue(MyArrayToSort.GetValue(RowIndex + 1, 1), RowIndex, 1)
                        MyArrayToSort.SetValue(MyArrayToSort.GetValue(RowIndex + 1, 2), RowIndex, 2)
                        MyArrayToSort.SetValue(Temp, RowIndex + 1, 1)
                        MyArrayToSort.SetValue(Temp2, RowIndex + 1, 2)
                        SwapBound = RowIndex
                    End If
                Next
            Loop While SwapBound > 0
        Else
            ' order on second column
            SwapBound = MyLastElement
            Do
                UboundEqual = SwapBound - 1
                SwapBound = 0
                For RowIndex = LBound(MyArrayToSort, 1) To UboundEqual

                    Temp = MyArrayToSort.GetValue(RowIndex, 1)
                    Temp2 = MyArrayToSort.GetValue(RowIndex, 2)
                    ' Column 2 values must convert through CInt. There is no Try in this method,
                    ' so a failed conversion leaves the array partly sorted and passes the
                    ' exception to the caller.
                    CompareValue = CInt(Temp2) > CInt(MyArrayToSort.GetValue(RowIndex + 1, 2)) Xor MySortDescending
                    If CompareValue Then
                        MyArrayToSort.SetValue(MyArrayToSort.GetValue(RowIndex + 1, 1), RowIndex, 1)
                        MyArrayToSort.SetValue(MyArrayToSort.GetValue(RowIndex + 1, 2), RowIndex, 2)
                        MyArrayToSort.SetValue(Temp, RowIndex + 1, 1)
                        MyArrayToSort.SetValue(Temp2, RowIndex + 1, 2)
                        SwapBound = RowIndex
                    End If
                Next
            Loop While SwapBound > 0
        End If

    End Sub


    ''' <summary>
    ''' Returns the first part of a member unique name without brackets: "[Time].[2004]" gives
    ''' "Time" and "[Product].&amp;[12]" gives "Product". A trailing ".DATAMEMBER" is removed first.
    ''' A name with neither "].[" nor "].&amp;[" gives an empty string, as does any error.
    ''' </summary>
    Public Shared Function ExtractDimensionCaption(ByVal MemberUniqueName As String) As String
        Dim StringPosition As Integer
        Dim ResolvedName As String = String.Empty
        Try
            If Right(MemberUniqueName, Len(".DATAMEMBER")) = ".DATAMEMBER" Then
                MemberUniqueName = Left(MemberUniqueName, Len(MemberUniqueName) - Len(".DATAMEMBER"))
            End If
            StringPosition = InStr(1, MemberUniqueName, "].[")
            If StringPosition > 0 Then
                ResolvedName = Left(MemberUniqueName, StringPosition - 1)
                ResolvedName = Replace(ResolvedName, "[", "")
                ResolvedName = Replace(ResolvedName, "]", "")
                Return ResolvedName
            Else
                ' The key form "].&[" is only tried when no "].[" appears anywhere in the name.
                StringPosition = InStr(1, MemberUniqueName, "].&[")
                If StringPosition > 0 Then
                    ResolvedName = Left(MemberUniqueName, StringPosition - 1)
                    ResolvedName = Replace(ResolvedName, "[", "")
                    ResolvedName = Replace(ResolvedName, "]", "")
                    Return ResolvedName
                Else
                    Return ""
                End If
            End If
        Catch ex As Exception
        End Try
        Return String.Empty
    End Function

    ''' <summary>
    ''' Returns the text before the first AS token of a set clause, passed through
    ''' OptimizeMdxCommand and trimmed. Blank input, a clause without AS, or an error gives "".
    ''' </summary>
    Public Shared Function GetSetName(ByVal MdxSetClause As String) As String
        Dim AsTokenPosition As Integer
        Dim SetName As String = ""
        Try
            If Len(Trim(MdxSetClause)) > 0 Then
                AsTokenPosition = FindMDXTokenPosition(MdxSetClause, "AS", 1, True, True)
                If AsTokenPosition > 0 Then
                    SetName = Trim(OptimizeMdxCommand(Left(MdxSetClause, AsTokenPosition - 1)))
                End If
            End If
        Catch ex As Exception
        End Try
        Return SetName
    End Function

    ''' <summary>
    ''' Removes surrounding spaces, every CR/LF pair and all square brackets, so "[Sales]" and
    ''' "Sales" end up the same; the query builders then add one pair of brackets back. A lone CR or
    ''' LF is left in place.
    ''' </summary>
    Public Shared Function NormalizeOlapItem(ByVal OlapItem As String) As String
        OlapItem = Trim(OlapItem)
        OlapItem = Replace(OlapItem, Chr(13) & Chr(10), "")
        OlapItem = Replace(OlapItem, "[", "")
        OlapItem = Replace(OlapItem, "]", "")
        Return OlapItem
    End Function

    ''' <summary>
    ''' Asks the server for a member's dimension unique name through a calculated measure on the
    ''' cube, then cuts the answer at its first "].[" or "].&amp;[". If no cell set comes back and
    ''' the error number is -2147217900, the name is parsed locally by
    ''' GetMemberDimensionNameFromMemberName; other failures give "". Leaving MdxCommand at its
    ''' default Nothing makes the first access throw, and the catch returns "".
    ''' </summary>
    Public Overloads Shared Function GetMemberDimensionName(ByVal OlapCubeName As String, ByVal MemberUniqueName As String, Optional ByVal MemberLevelDepth As Integer = 0, Optional ByVal MdxCommand As QueryResult = Nothing) As String
        Dim myGetMemberDimensionNameMdxQuery As String
        Dim myCellSet As Microsoft.AnalysisServices.AdomdClient.CellSet
        Dim myError As VirtualErrorInfoBase
        Dim MemberDimensionName As String = String.Empty
        Dim ReturnValue As String = String.Empty
        Try
            If MdxCommand.SelectedCube Is Nothing Then
                Return ReturnValue
            End If
            OlapCubeName = NormalizeOlapItem(OlapCubeName)
            MemberUniqueName = Replace(MemberUniqueName, "''", "'")
            ' Collapsing '' before doubling every ' makes escaped and unescaped input come out the
            ' same, with each quote doubled once, as the member sits inside a single-quoted
            ' expression: "O'Neil" and "O''Neil" both become "O''Neil".
            MemberUniqueName = Replace(MemberUniqueName, "'", "''")
            ' Removing ".CHILDREN" makes the expression refer to the member itself rather than to
            ' its children.
            MemberUniqueName = Replace(MemberUniqueName, ".CHILDREN", "")
            ' define the query to execute
            myGetMemberDimensionNameMdxQuery = "WITH" & vbNewLine
            ' The finished query is WITH MEMBER [Measures].[myMember] AS
            ' '<member>.Dimension.UniqueName' SELECT {[Measures].[myMember]} ON AXIS(0) FROM
            ' [cube], and its single cell holds the requested name as text.
            myGetMemberDimensionNameMdxQuery = myGetMemberDimensionNameMdxQuery & "MEMBER [Measures].[myMember]" & vbNewLine & "AS " & vbNewLine & "'"
            myGetMemberDimensionNameMdxQuery = myGetMemberDimensionNameMdxQuery & MemberUniqueName & ".Dimension.UniqueName'" & vbNewLine
            myGetMemberDimensionNameMdxQuery = myGetMemberDimensionNameMdxQuery & "SELECT" & vbNewLine
            myGetMemberDimensionNameMdxQuery = myGetMemberDimensionNameMdxQuery & "{" & vbNewLine
            myGetMemberDimensionNameMdxQuery = myGetMemberDimensionNameMdxQuery & "[Measures].[myMember]" & vbNewLine
            myGetMemberDimensionNameMdxQuery = myGetMemberDimensionNameMdxQuery & "}" & vbNewLine
            myGetMemberDimensionNameMdxQuery = myGetMemberDimensionNameMdxQuery & "ON AXIS(0)" & vbNewLine
            myGetMemberDimensionNameMdxQuery = myGetMemberDimensionNameMdxQuery & "FROM" & vbNewLine
            myGetMemberDimensionNameMdxQuery = myGetMemberDimensionNameMdxQuery & "[" & OlapCubeName & "]"
            ' execute query
            myError = Nothing
            ' myError is passed in for ExecuteCellSet to fill, and it is read only when no cell
            ' set comes back.
            myCellSet = MdxCommand.SelectedCube.ExecuteCellSet(myGetMemberDimensionNameMdxQuery, myError)
            If Not myCellSet Is Nothing Then
                If myCellSet.Axes(0).Positions.Count > 0 Then
                    MemberDimensionName = myCellSet.Item(0).Value
                    If InStr(MemberDimensionName, "].[") > 0 Then
                        ' Left up to the InStr position keeps the closing bracket, so
                        ' "[Time].[Calendar]" gives "[Time]". A value with neither separator is
                        ' returned whole.
                        MemberDimensionName = Left(MemberDimensionName, InStr(MemberDimensionName, "].["))
                    Else
                        If InStr(MemberDimensionName, "].&[") > 0 Then
                            MemberDimensionName = Left(MemberDimensionName, InStr(MemberDimensionName, "].&["))
                        End If
                    End If
                    ReturnValue = MemberDimensionName
                Else
                    ReturnValue = ""
                End If
            Else
                If myError.Number = -2147217900 Then
                    ' The fallback receives the name after the quote and ".CHILDREN" rewrite
                    ' above.
                    ReturnValue = GetMemberDimensionNameFromMemberName(MemberUniqueName, MemberLevelDepth)
                Else
                    ReturnValue = ""
                End If
            End If
        Catch ex As Exception
            ReturnValue = ""
        End Try
        Return ReturnValue
    End Function

    ''' <summary>
    ''' Runs the same one-cell query as GetMemberDimensionName but with .Hierarchy.UniqueName, and
    ''' returns the value without shortening it. On error number -2147217900 it sets
    ''' IsCaluculatedWithMember to True and returns the name parsed by
    ''' GetMemberDimensionNameFromMemberName. The flag is never set back to False here, so a True
    ''' the caller passed in stays True.
    ''' </summary>
    Public Overloads Shared Function GetMemberHierarchyName(ByVal OlapCubeName As String, ByVal MemberUniqueName As String, Optional ByVal MemberLevelDepth As Integer = 0, Optional ByVal MdxCommand As QueryResult = Nothing, Optional ByRef IsCaluculatedWithMember As Boolean = False) As String
        Dim myGetMemberDimensionNameMdxQuery As String
        Dim myCellSet As Microsoft.AnalysisServices.AdomdClient.CellSet
        Dim myError As VirtualErrorInfoBase
        Dim HierarchyName As String
        Try
            If MdxCommand.SelectedCube Is Nothing Then
                Return ""
            End If
            OlapCubeName = NormalizeOlapItem(OlapCubeName)
            MemberUniqueName = Replace(MemberUniqueName, "''", "'")
            MemberUniqueName = Replace(MemberUniqueName, "'", "''")
            MemberUniqueName = Replace(MemberUniqueName, ".CHILDREN", "")
            ' define the query to execute
            myGetMemberDimensionNameMdxQuery = "WITH" & vbNewLine
            myGetMemberDimensionNameMdxQuery = myGetMemberDimensionNameMdxQuery & "MEMBER [Measures].[myMember]" & vbNewLine & "AS " & vbNewLine & "'"
            myGetMemberDimensionNameMdxQuery = myGetMemberDimensionNameMdxQuery & MemberUniqueName & ".Hierarchy.UniqueName'" & vbNewLine
            myGetMemberDimensionNameMdxQuery = myGetMemberDimensionNameMdxQuery & "SELECT" & vbNewLine
            myGetMemberDimensionNameMdxQuery = myGetMemberDimensionNameMdxQuery & "{" & vbNewLine
            myGetMemberDimensionNameMdxQuery = myGetMemberDimensionNameMdxQuery & "[Measures].[myMember]" & vbNewLine
            myGetMemberDimensionNameMdxQuery = myGetMemberDimensionNameMdxQuery & "}" & vbNewLine
            myGetMemberDimensionNameMdxQuery = myGetMemberDimensionNameMdxQuery & "ON AXIS(0)" & vbNewLine
            myGetMemberDimensionNameMdxQuery = myGetMemberDimensionNameMdxQuery & "FROM" & vbNewLine
            myGetMemberDimensionNameMdxQuery = myGetMemberDimensionNameMdxQuery & "[" & OlapCubeName & "]"
            ' execute query
            myError = Nothing
            myCellSet = MdxCommand.SelectedCube.ExecuteCellSet(myGetMemberDimensionNameMdxQuery, myError)
            If Not myCellSet Is Nothing Then
                If myCellSet.Axes(0).Positions.Count > 0 Then
                    HierarchyName = myCellSet.Item(0).Value
                    Return HierarchyName
                Else
                    Return ""
                End If
            Else
                If myError.Number = -2147217900 Then
                    IsCaluculatedWithMember = True
                    Return GetMemberDimensionNameFromMemberName(MemberUniqueName, MemberLevelDepth)
                Else
                    Return ""
                End If
            End If
        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Resolves a member expression to its unique name with a one-cell ".UniqueName" query on
    ''' MySelectedCube; if no cube is passed, it returns "". On error number -2147217900 it sets
    ''' IsCaluculatedWithMember to True and returns the input after the rewrite below, with quotes
    ''' doubled and ".CHILDREN" removed, instead of a server answer.
    ''' </summary>
    Public Overloads Shared Function GetMemberUniqueName(ByVal OlapCubeName As String, ByVal MemberUniqueName As String, Optional ByVal MemberLevelDepth As Integer = 0, Optional ByVal MySelectedCube As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Cube = Nothing, Optional ByRef IsCaluculatedWithMember As Boolean = False) As String
        Dim myGetMemberDimensionNameMdxQuery As String
        Dim myCellSet As Microsoft.AnalysisServices.AdomdClient.CellSet
        Dim myError As VirtualErrorInfoBase
        Dim TmpMemberName As String
        Try
            If MySelectedCube Is Nothing Then
                Return ""
            End If
            OlapCubeName = NormalizeOlapItem(OlapCubeName)
            MemberUniqueName = Replace(MemberUniqueName, "''", "'")
            MemberUniqueName = Replace(MemberUniqueName, "'", "''")
            MemberUniqueName = Replace(MemberUniqueName, ".CHILDREN", "")
            ' define the query to execute
            myGetMemberDimensionNameMdxQuery = "WITH" & vbNewLine
            myGetMemberDimensionNameMdxQuery = myGetMemberDimensionNameMdxQuery & "MEMBER [Measures].[myMember]" & vbNewLine & "AS " & vbNewLine & "'"
            myGetMemberDimensionNameMdxQuery = myGetMemberDimensionNameMdxQuery & MemberUniqueName & ".UniqueName'" & vbNewLine
            myGetMemberDimensionNameMdxQuery = myGetMemberDimensionNameMdxQuery & "SELECT" & vbNewLine
            myGetMemberDimensionNameMdxQuery = myGetMemberDimensionNameMdxQuery & "{" & vbNewLine
            myGetMemberDimensionNameMdxQuery = myGetMemberDimensionNameMdxQuery & "[Measures].[myMember]" & vbNewLine
            myGetMemberDimensionNameMdxQuery = myGetMemberDimensionNameMdxQuery & "}" & vbNewLine
            myGetMemberDimensionNameMdxQuery = myGetMemberDimensionNameMdxQuery & "ON AXIS(0)" & vbNewLine
            myGetMemberDimensionNameMdxQuery = myGetMemberDimensionNameMdxQuery & "FROM" & vbNewLine
            myGetMemberDimensionNameMdxQuery = myGetMemberDimensionNameMdxQuery & "[" & OlapCubeName & "]"
            ' execute query
            myError = Nothing
            myCellSet = MySelectedCube.ExecuteCellSet(myGetMemberDimensionNameMdxQuery, myError)
            If Not myCellSet Is Nothing Then
                If myCellSet.Axes(0).Positions.Count > 0 Then
                    TmpMemberName = myCellSet.Item(0).Value
                    Return TmpMemberName
                Else
                    Return ""
                End If
            Else
                If myError.Number = -2147217900 Then
                    IsCaluculatedWithMember = True
                    Return MemberUniqueName
                Else
                    Return ""
                End If
            End If
        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Builds a dimension or hierarchy name from the text of a member unique name, without asking
    ''' the server. The name is broken into parts at "].[" and "].&amp;["; for N parts, if N minus
    ''' MemberLevelDepth is 1 it returns "[part1]", otherwise "[part1].[part2]". Example
    ''' "[Time].[Calendar].[2004]" has 3 parts: depth 0 gives "[Time].[Calendar]" and depth 2 gives
    ''' "[Time]".
    ''' </summary>
    Public Shared Function GetMemberDimensionNameFromMemberName(ByVal MemberUniqueName As String, ByVal MemberLevelDepth As Integer) As String
        Dim MdxCommandPos1 As Integer
        Dim MdxCommandPos2 As Integer
        Dim DimensionsArray() As String
        Dim HierarchiesArray() As String
        Dim ResultMembers As Microsoft.VisualBasic.Collection
        Dim TmpStringValue As String
        TmpStringValue = String.Empty
        Try
            If Right(MemberUniqueName, ".DATAMEMBER".Length) = ".DATAMEMBER" Then
                MemberUniqueName = Left(MemberUniqueName, MemberUniqueName.Length - ".DATAMEMBER".Length)
            End If
            MemberUniqueName = Replace(MemberUniqueName, "''", "'")
            ' This is the same rewrite the callers apply, and repeating it leaves an already
            ' rewritten name unchanged, because '' first collapses back to '.
            MemberUniqueName = Replace(MemberUniqueName, "'", "''")
            MemberUniqueName = Replace(MemberUniqueName, ".CHILDREN", "")
            ResultMembers = New Microsoft.VisualBasic.Collection
            ' TmpStringValue is set here so that an exception later returns the rewritten member
            ' name rather than an empty string.
            TmpStringValue = MemberUniqueName
            ' Split member unique name in its components
            DimensionsArray = Split(TmpStringValue, "].[")

            For MdxCommandPos1 = LBound(DimensionsArray) To UBound(DimensionsArray)
                ' get hierarch name and member name
                ' eg. Hierarchy.[Member_x]
                HierarchiesArray = Split(DimensionsArray(MdxCommandPos1), "].&[")
                If UBound(HierarchiesArray) > 0 Then
                    For MdxCommandPos2 = LBound(HierarchiesArray) To UBound(HierarchiesArray)
                        ResultMembers.Add(HierarchiesArray(MdxCommandPos2))
                    Next
                Else
                    ResultMembers.Add(DimensionsArray(MdxCommandPos1))
                End If
            Next

            ' Indices 1 to Count line up with the 1-based Collection, and index 0 stays empty.
            ReDim DimensionsArray(ResultMembers.Count)
            For MdxCommandPos1 = 1 To ResultMembers.Count
                DimensionsArray(MdxCommandPos1) = Replace(ResultMembers(MdxCommandPos1), "[", "")
                DimensionsArray(MdxCommandPos1) = Replace(DimensionsArray(MdxCommandPos1), "]", "")
            Next
            ' UBound minus LBound plus 1 is Count plus 1 because of the empty slot, so this works
            ' out to Count minus MemberLevelDepth.
            MdxCommandPos1 = (UBound(DimensionsArray) - LBound(DimensionsArray) + 1) - (MemberLevelDepth + 1)
            ' With only one part and a result other than 1, DimensionsArray(2) does not exist, and
            ' the catch path returns TmpStringValue.
            If MdxCommandPos1 = 1 Then
                Return "[" & DimensionsArray(1) & "]"
            Else
                Return "[" & DimensionsArray(1) & "].[" & DimensionsArray(2) & "]"
            End If
        Catch ex As Exception
        Finally
        End Try
        Return TmpStringValue
    End Function


    ''' <summary>
    ''' Returns True for values whose VarType is one of the listed numeric types, and for strings
    ''' that CDbl can convert. Any other type, such as Boolean, Date or Nothing, gives False.
    ''' IsNumeric on the converted Double is always True, so the real test is whether CDbl throws,
    ''' which the catch turns into False: "12" passes and "abc" does not.
    ''' </summary>
    Public Shared Function IsNumericVariant(ByVal VariantValue As Object) As Boolean

        Try

            Dim vType As VariantType
            Dim n_value As Double

            vType = VarType(VariantValue)

            Select Case vType
                Case VariantType.Short, vbSingle, vbDouble, vbDecimal, _
                    vbInteger, vbLong, vbCurrency
                    n_value = CDbl(VariantValue)
                    If IsNumeric(n_value) Then
                        Return True
                    End If

                Case vbString
                    n_value = CDbl(VariantValue)
                    If IsNumeric(n_value) Then
                        Return True
                    End If
                Case Else
                    Return False
            End Select


        Catch ex As Exception

        End Try
        Return False
    End Function

End Class
