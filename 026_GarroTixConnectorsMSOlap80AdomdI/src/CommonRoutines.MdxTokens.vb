' Locates MDX keywords inside query text and tidies that text by trimming, re-indenting,
' collapsing blank lines and dropping redundant spaces. The two token finders search
' case-insensitively with InStr. They pass each hit to IsValidToken for a whole-word check, which
' itself normalises the matched slice through OptimizeMdxCommand, and they use CountTokens on the
' text before the hit to test quote and bracket parity. RemoveExtraBlanks must call
' DoubleSquareBrackets_Remove before its scan and DoubleSquareBrackets_BringBack after it, so
' escaped "]]" pairs are not read as closing brackets. No fields are declared, so the functions
' share no state.
Option Explicit On

Imports GarroTix.Strings
Imports GarroTix.ErrorHandling
Imports GarroTix.Connectors.MSOlap80.CommonDefinitions.Commands

Partial Public Class CommonRoutines

    ''' <summary>
    ''' Returns the 1-based position of the first whole-word, case-insensitive hit that lies outside
    ''' quoted text and at or after MinimumPosition; it returns 0 when there is none or any
    ''' exception occurs. For "'a FROM b' FROM c" and token "from", the hit at 4 has one apostrophe
    ''' before it (odd, so it is inside a literal) and is skipped, and the hit at 12 has two and is
    ''' returned.
    ''' </summary>
    Public Shared Function FindMDXTokenPosition(ByVal StringToSearch As String, _
                                                ByVal TokenToFind As String, _
                                                Optional ByVal MinimumPosition As Long = 1, _
                                                Optional ByVal FindStandaloneToken As Boolean = False, _
                                                Optional ByVal IgnoreQuotes As Boolean = False) As Integer
        Dim myCondition As Boolean
        Dim myFoundCondition As Boolean
        Dim myOpenBrackets As Integer
        Dim myCloseBrackets As Integer
        Dim myReturnedValue As Integer
        Dim myStartPosition As Integer
        Dim ex As System.Exception
        Dim myAposQuantity As Integer
        Dim myQuoteQuantity As Integer
        Try
            myStartPosition = 0
            ' When the token is as long as the string or longer, the loop never runs and the
            ' result is 0.
            Do While (myStartPosition < Len(StringToSearch) - Len(TokenToFind))
                myReturnedValue = InStr(myStartPosition + 1, StringToSearch.ToLower(), TokenToFind.ToLower(), CompareMethod.Text)
                If myReturnedValue = 0 Then
                    FindMDXTokenPosition = 0
                    Exit Function
                ElseIf myReturnedValue = 1 Then
                    If IsValidToken(StringToSearch, TokenToFind, myReturnedValue) Then
                        ' Forcing both counts to 2, an even value, makes the parity test below
                        ' always pass, so quoted text is searched like any other text.
                        If IgnoreQuotes Then
                            myAposQuantity = 2
                            myQuoteQuantity = 2
                        Else
                            ' Quotes are counted from the string start up to the hit, so an odd
                            ' count means the hit sits inside an open literal.
                            myAposQuantity = CountTokens(Left(StringToSearch, myReturnedValue - 1), "'")
                            myQuoteQuantity = CountTokens(Left(StringToSearch, myReturnedValue - 1), """")
                        End If
                        If FindStandaloneToken Then
                            myCondition = True
                        Else
                            myCondition = (myOpenBrackets = myCloseBrackets)
                        End If
                        If myCondition Then
                            If (myAposQuantity Mod 2 = 0) And (myQuoteQuantity Mod 2 = 0) Then
                                ' Hits before MinimumPosition are skipped rather than searched
                                ' past, so the quote parity is still counted from position 1 and
                                ' not from MinimumPosition.
                                If myReturnedValue >= MinimumPosition Then
                                    FindMDXTokenPosition = myReturnedValue
                                    Return FindMDXTokenPosition
                                Else
                                    ' The next search resumes after the whole token, so hits never
                                    ' overlap.
                                    myStartPosition = myReturnedValue + Len(TokenToFind)
                                End If
                            Else
                                myStartPosition = myReturnedValue + Len(TokenToFind)
                            End If
                        Else
                            myStartPosition = myReturnedValue + Len(TokenToFind)
                        End If
                    Else
                        myStartPosition = myReturnedValue + Len(TokenToFind)
                    End If
                Else
                    If IsValidToken(StringToSearch, TokenToFind, myReturnedValue) Then
                        If IgnoreQuotes Then
                            myAposQuantity = 2
                            myQuoteQuantity = 2
                        Else
                            myAposQuantity = CountTokens(Left(StringToSearch, myReturnedValue - 1), "'")
                            myQuoteQuantity = CountTokens(Left(StringToSearch, myReturnedValue - 1), """")
                        End If
                        If FindStandaloneToken Then
                            myCondition = True
                        Else
                            myCondition = (myOpenBrackets = myCloseBrackets)
                        End If
                        If myCondition Then
                            If (myAposQuantity Mod 2 = 0) And (myQuoteQuantity Mod 2 = 0) Then
                                If myReturnedValue >= MinimumPosition Then
                                    FindMDXTokenPosition = myReturnedValue
                                    Return FindMDXTokenPosition
                                Else
                                    myStartPosition = myReturnedValue + Len(TokenToFind)
                                End If
                            Else
                                myStartPosition = myReturnedValue + Len(TokenToFind)
                            End If
                        Else
                            myStartPosition = myReturnedValue + Len(TokenToFind)
                        End If
                    Else
                        myStartPosition = myReturnedValue + Len(TokenToFind)
                    End If
                End If
            Loop
        Catch ex
            'do nothing
        End Try
    End Function

    ''' <summary>
    ''' A private, non-shared variant that also counts (), {} and [] before each hit. In standalone
    ''' mode all three pairs must be balanced, which accepts only top-level hits; otherwise only
    ''' square brackets must balance, so a word inside a bracketed name is skipped. For "{[Set
    ''' With]} WITH x" the hit at 7 has one "[" and no "]" before it and is rejected, and the hit at
    ''' 14 is returned.
    ''' </summary>
    Private Function FindMDXTokenPosition_With(ByVal StringToSearch As String, _
                                               ByVal TokenToFind As String, _
                                               Optional ByVal MinimumPosition As Long = 1, _
                                               Optional ByVal FindStandaloneToken As Boolean = False, _
                                               Optional ByVal IgnoreQuotes As Boolean = False) As Integer
        Dim myConditionMet As Boolean
        Dim myFoundCondition As Boolean
        Dim myOpenBraces As Integer
        Dim myCloseBraces As Integer
        Dim myOpenParenthesis As Integer
        Dim myCloseParenthesis As Integer
        Dim myOpenBrackets As Integer
        Dim myCloseBrackets As Integer
        Dim myReturnedValue As Integer
        Dim myStartPosition As Integer
        Dim ex As System.Exception
        Dim myAposQuantity As Integer
        Dim myQuoteQuantity As Integer
        Try
            myStartPosition = 0
            Do While (myStartPosition < Len(StringToSearch) - Len(TokenToFind))
                myReturnedValue = InStr(myStartPosition + 1, StringToSearch.ToLower(), TokenToFind.ToLower(), CompareMethod.Text)
                If myReturnedValue = 0 Then
                    FindMDXTokenPosition_With = 0
                    Exit Function
                ElseIf myReturnedValue = 1 Then
                    If IsValidToken(StringToSearch, TokenToFind, myReturnedValue) Then
                        ' All six counts are rebuilt from the string start for every hit, so the
                        ' cost grows with the hit position.
                        myOpenParenthesis = CountTokens(Left(StringToSearch, myReturnedValue - 1), "(")
                        myCloseParenthesis = CountTokens(Left(StringToSearch, myReturnedValue - 1), ")")
                        myOpenBraces = CountTokens(Left(StringToSearch, myReturnedValue - 1), "{")
                        myCloseBraces = CountTokens(Left(StringToSearch, myReturnedValue - 1), "}")
                        myOpenBrackets = CountTokens(Left(StringToSearch, myReturnedValue - 1), "[")
                        myCloseBrackets = CountTokens(Left(StringToSearch, myReturnedValue - 1), "]")
                        If IgnoreQuotes Then
                            myAposQuantity = 2
                            myQuoteQuantity = 2
                        Else
                            myAposQuantity = CountTokens(Left(StringToSearch, myReturnedValue - 1), "'")
                            myQuoteQuantity = CountTokens(Left(StringToSearch, myReturnedValue - 1), """")
                        End If
                        If FindStandaloneToken Then
                            ' Standalone mode requires every pair type to be balanced before the
                            ' hit.
                            myFoundCondition = (myOpenParenthesis = myCloseParenthesis)
                            myFoundCondition = myFoundCondition And (myOpenBraces = myCloseBraces)
                            myFoundCondition = myFoundCondition And (myOpenBrackets = myCloseBrackets)
                        Else
                            ' Outside standalone mode only square brackets are checked, so a hit
                            ' inside (...) or {...} is still accepted.
                            myFoundCondition = (myOpenBrackets = myCloseBrackets)
                        End If
                        If myFoundCondition Then
                            If (myAposQuantity Mod 2 = 0) And (myQuoteQuantity Mod 2 = 0) Then
                                If myReturnedValue >= MinimumPosition Then
                                    FindMDXTokenPosition_With = myReturnedValue
                                    Return FindMDXTokenPosition_With
                                Else
                                    myStartPosition = myReturnedValue + Len(TokenToFind)
                                End If
                            Else
                                myStartPosition = myReturnedValue + Len(TokenToFind)
                            End If
                        Else
                            myStartPosition = myReturnedValue + Len(TokenToFind)
                        End If
                    Else
                        myStartPosition = myReturnedValue + Len(TokenToFind)
                    End If
                Else
                    ' This branch matches the position-1 branch above; only the surrounding text
                    ' differs, and at position 1 there is none, so every count there is zero.
                    If IsValidToken(StringToSearch, TokenToFind, myReturnedValue) Then
                        myOpenParenthesis = CountTokens(Left(StringToSearch, myReturnedValue - 1), "(")
                        myCloseParenthesis = CountTokens(Left(StringToSearch, myReturnedValue - 1), ")")
                        myOpenBraces = CountTokens(Left(StringToSearch, myReturnedValue - 1), "{")
                        myCloseBraces = CountTokens(Left(StringToSearch, myReturnedValue - 1), "}")
                        myOpenBrackets = CountTokens(Left(StringToSearch, myReturnedValue - 1), "[")
                        myCloseBrackets = CountTokens(Left(StringToSearch, myReturnedValue - 1), "]")
                        If IgnoreQuotes Then
                            myAposQuantity = 2
                            myQuoteQuantity = 2
                        Else
                            myAposQuantity = CountTokens(Left(StringToSearch, myReturnedValue - 1), "'")
                            myQuoteQuantity = CountTokens(Left(StringToSearch, myReturnedValue - 1), """")
                        End If
                        If FindStandaloneToken Then
                            myFoundCondition = (myOpenParenthesis = myCloseParenthesis)
                            myFoundCondition = myFoundCondition And (myOpenBraces = myCloseBraces)
                            myFoundCondition = myFoundCondition And (myOpenBrackets = myCloseBrackets)
                        Else
                            myFoundCondition = (myOpenBrackets = myCloseBrackets)
                        End If
                        myConditionMet = myFoundCondition
                        If myConditionMet Then
                            If (myAposQuantity Mod 2 = 0) And (myQuoteQuantity Mod 2 = 0) Then
                                If myReturnedValue >= MinimumPosition Then
                                    FindMDXTokenPosition_With = myReturnedValue
                                    Return FindMDXTokenPosition_With
                                Else
                                    myStartPosition = myReturnedValue + Len(TokenToFind)
                                End If
                            Else
                                myStartPosition = myReturnedValue + Len(TokenToFind)
                            End If
                        Else
                            myStartPosition = myReturnedValue + Len(TokenToFind)
                        End If
                    Else
                        myStartPosition = myReturnedValue + Len(TokenToFind)
                    End If
                End If
            Loop
        Catch ex
            'do nothing
        End Try
    End Function


    ''' <summary>
    ''' Treats "|" as a line break and turns tabs into three spaces. It then trims, strips
    ''' indentation after each CRLF and collapses runs of blank lines. "SELECT|   x||FROM c" becomes
    ''' SELECT, x and FROM c on three lines. If the input is Nothing, the Length call throws, the
    ''' exception is caught, and Nothing is returned.
    ''' </summary>
    Public Shared Function OptimizeMdxCommand(ByVal MyInputString As String) As String
        Dim Find As Integer
        OptimizeMdxCommand = String.Empty
        Try
            OptimizeMdxCommand = MyInputString

            If OptimizeMdxCommand.Length > 0 Then
                OptimizeMdxCommand = Replace(OptimizeMdxCommand, "|", vbNewLine)
                OptimizeMdxCommand = Replace(OptimizeMdxCommand, vbTab, Space(3))
                OptimizeMdxCommand = OptimizeMdxCommand.Trim

                ' Each Replace pass removes one space after every CRLF, so a line indented n
                ' spaces needs n passes before InStr stops finding a match.
                Do While (True)
                    Find = InStr(1, OptimizeMdxCommand, vbNewLine & " ", CompareMethod.Text)
                    If Find > 0 Then
                        OptimizeMdxCommand = Replace(OptimizeMdxCommand, vbNewLine & " ", vbNewLine)
                        OptimizeMdxCommand = OptimizeMdxCommand.Trim
                    Else
                        Exit Do
                    End If
                Loop

                ' Replace does not rescan its own output, so three CRLFs become two on the first
                ' pass and one on the second; hence the loop.
                Do While (True)
                    Find = InStr(1, OptimizeMdxCommand, vbNewLine & vbNewLine, CompareMethod.Text)
                    If Find > 0 Then
                        OptimizeMdxCommand = Replace(OptimizeMdxCommand, vbNewLine & vbNewLine, vbNewLine)
                        OptimizeMdxCommand = OptimizeMdxCommand.Trim
                    Else
                        Exit Do
                    End If
                Loop

                If Left(OptimizeMdxCommand, vbNewLine.Length) = vbNewLine Then OptimizeMdxCommand = Mid(OptimizeMdxCommand, vbNewLine.Length + 1)
                If Right(OptimizeMdxCommand, vbNewLine.Length) = vbNewLine Then OptimizeMdxCommand = Mid(OptimizeMdxCommand, 1, OptimizeMdxCommand.Length - vbNewLine.Length)
            End If
        Catch ex As Exception
        Finally
            OptimizeMdxCommand = OptimizeMdxCommand
        End Try
    End Function

    ''' <summary>
    ''' Splitting on the token yields one more piece than there are non-overlapping occurrences, so
    ''' the count is upper bound minus lower bound. "a'b'c" with "'" gives three pieces and returns
    ''' 2. The match is case-sensitive, and the clamp keeps the result at zero or above.
    ''' </summary>
    Public Shared Function CountTokens(ByVal StringToSearch As String, _
                                       ByVal TokenToFind As String) As Integer
        Dim myElements() As String
        CountTokens = 0
        myElements = Split(StringToSearch, TokenToFind)
        CountTokens = myElements.GetUpperBound(0) - myElements.GetLowerBound(0)
        If CountTokens < 0 Then CountTokens = 0
    End Function

    ''' <summary>
    ''' Whole-word check for a hit already found at myTokenPosition. The slice there must equal the
    ''' token ignoring case, and the characters on both sides must be CR, LF, tab, space, "}", "]",
    ''' ")", "'" or ",". In "x,FROM)" the hit is valid, while in "a.FROM" or "(FROM" it is not. A
    ''' mismatch or a caught exception leaves the default False.
    ''' </summary>
    Public Shared Function IsValidToken(ByVal StringToSearch As String, _
                                        ByVal TokenToFind As String, _
                                        ByVal myTokenPosition As Integer) As Boolean
        Dim myIsValid As Boolean = True
        Dim myPreviousChar As String
        Dim myNextChar As String
        Dim myFoundToken As String
        Dim ex As System.Exception
        Try
            ' The slice is normalised and upper-cased before the comparison, so case differences
            ' alone never reject a hit.
            myFoundToken = UCase(OptimizeMdxCommand(Mid(StringToSearch, myTokenPosition, Len(TokenToFind))))
            If myFoundToken = UCase(TokenToFind) Then
                ' A hit at position 1 has no preceding character and passes this side of the
                ' check.
                If myTokenPosition > 1 Then
                    myPreviousChar = Mid(StringToSearch, myTokenPosition - 1, 1)
                    Select Case myPreviousChar
                        Case vbCr, vbLf, vbTab, " ", "}", "]", ")", "'", ","
                            IsValidToken = True
                        Case Else
                            IsValidToken = False
                            Exit Function
                    End Select
                Else
                    IsValidToken = True
                End If
                ' Mid past the end of the string returns an empty string, which falls to Case
                ' Else, so a token that ends the string is never valid.
                myNextChar = Mid(StringToSearch, myTokenPosition + Len(TokenToFind), 1)
                Select Case myNextChar
                    Case vbCr, vbLf, vbTab, " ", "}", "]", ")", "'", ","
                        ' myIsValid is never changed from True, so this keeps the result decided
                        ' by the preceding character.
                        IsValidToken = IsValidToken And myIsValid
                    Case Else
                        IsValidToken = False
                End Select
            End If
        Catch ex
            'do nothing
        End Try
    End Function

    ''' <summary>
    ''' Indents text by three spaces unless it already starts with three; empty or whitespace-only
    ''' input is returned unchanged. "x" becomes "   x", and "  x" with two spaces becomes five
    ''' spaces followed by x.
    ''' </summary>
    Public Shared Function AppendLeadingSpaces(ByVal MyInputString As String) As String
        AppendLeadingSpaces = MyInputString
        If Len(Trim(MyInputString)) > 0 Then
            If Left(MyInputString, Len("   ")) <> "   " Then AppendLeadingSpaces = "   " & MyInputString
        End If
    End Function

    ''' <summary>
    ''' Each character of MyTokenToStrip is handled once and in order, removing all of its leading
    ''' copies; earlier characters are not revisited. ", a" with " ," keeps its space and returns "
    ''' a", while the same text with ", " returns "a".
    ''' </summary>
    Public Shared Function StripLeadingTokens(ByVal MyInputString As String, _
                                              ByVal MyTokenToStrip As String) As String
        Dim myLoopCounter As Integer
        Dim myTokenLength As Integer
        StripLeadingTokens = MyInputString
        If Len(MyInputString) > 0 Then
            myTokenLength = Len(MyTokenToStrip)
            For myLoopCounter = 1 To myTokenLength
                ' The length test comes first with AndAlso, so Asc is never called on an empty
                ' string once everything has been stripped.
                Do While Len(StripLeadingTokens) > 0 AndAlso (Asc(Left(StripLeadingTokens, 1)) = Asc(Mid(MyTokenToStrip, myLoopCounter, 1)))
                    StripLeadingTokens = Mid(StripLeadingTokens, 2)
                Loop
            Next
        End If
    End Function

    Public Shared Function FindAxisToken(ByVal MyInputString As String) As String
        Dim myLoopCounter As Integer
        FindAxisToken = MyInputString
        If MyInputString.Length > 0 Then
            For myLoopCounter = 1 To MyInputString.Length
            Next
        End If
    End Function

    ''' <summary>
    ''' Splits on the separator, trims each piece and adds every piece in order, so duplicates and
    ''' empty pieces are kept. "a  b" with a space gives "a", "" and "b". Nothing compares equal to
    ''' "" here and yields an empty collection, and a caught exception leaves the pieces added so
    ''' far.
    ''' </summary>
    Public Shared Function Words(ByVal MyInputString As String, _
                                 Optional ByVal MyTokenSeparator As String = " ") As StringCollection
        Dim myLoopCounter As Integer
        Dim myElements() As String
        Words = New StringCollection
        Dim myWord As String
        Dim ex As System.Exception
        Try
            If MyInputString = "" Then Exit Function
            myWord = MyInputString
            myElements = myWord.Split(MyTokenSeparator)
            If Not myElements Is Nothing Then
                For myLoopCounter = myElements.GetLowerBound(0) To myElements.GetUpperBound(0)
                    myWord = Trim(myElements(myLoopCounter))
                    Words.Add(myWord)
                Next
            End If
        Catch ex
            'do nothing
        End Try
    End Function

    ''' <summary>
    ''' Uses the same split and trim as Words, but hands each piece to CPStrings.Add, so any
    ''' filtering of repeats depends on that collection.
    ''' </summary>
    Public Shared Function UniqueWords(ByVal MyInputString As String, _
                                       Optional ByVal MyTokenSeparator As String = " ") As CPStrings
        Dim myLoopCounter As Integer
        Dim myElements() As String
        UniqueWords = New CPStrings
        Dim myWord As String
        Dim ex As System.Exception
        Try
            If MyInputString = "" Then Exit Function
            myWord = MyInputString
            myElements = myWord.Split(MyTokenSeparator)
            If Not myElements Is Nothing Then
                For myLoopCounter = myElements.GetLowerBound(0) To myElements.GetUpperBound(0)
                    myWord = Trim(myElements(myLoopCounter))
                    UniqueWords.Add(myWord)
                Next
            End If
        Catch ex
            'do nothing
        End Try
    End Function

    ''' <summary>
    ''' The mirror of StripLeadingTokens at the end of the string: "a ," with " ," checks the space
    ''' first, finds a comma last, strips the comma, and returns "a ".
    ''' </summary>
    Public Shared Function StripTrailingTokens(ByVal MyInputString As String, _
                                               ByVal MyTokenToStrip As String) As String
        Dim myLoopCounter As Integer
        Dim myTokenLength As Integer
        StripTrailingTokens = MyInputString
        If Len(MyInputString) > 0 Then
            myTokenLength = Len(MyTokenToStrip)
            For myLoopCounter = 1 To myTokenLength
                ' Asc compares single character codes, and the length guard stops Right from being
                ' read on an empty string.
                Do While Len(StripTrailingTokens) > 0 AndAlso (Asc(Right(StripTrailingTokens, 1)) = Asc(Mid(MyTokenToStrip, myLoopCounter, 1)))
                    StripTrailingTokens = Mid(StripTrailingTokens, 1, Len(StripTrailingTokens) - 1)
                Loop
            Next
        End If
    End Function

    ''' <summary>
    ''' MDX writes a literal "]" inside a bracketed name as "]]". Masking those pairs lets
    ''' RemoveExtraBlanks treat every remaining "]" as a real close. The round trip restores the
    ''' text only if ReplaceDoubleBracketsString does not already occur in the input.
    ''' </summary>
    Public Shared Function DoubleSquareBrackets_Remove(ByVal s As String) As String
        DoubleSquareBrackets_Remove = s
        DoubleSquareBrackets_Remove = s.Replace("]]", ReplaceDoubleBracketsString)
    End Function

    ''' <summary>
    ''' Reverses DoubleSquareBrackets_Remove; call it only on text that was masked, after all
    ''' bracket-sensitive processing.
    ''' </summary>
    Public Shared Function DoubleSquareBrackets_BringBack(ByVal s As String) As String
        DoubleSquareBrackets_BringBack = s
        DoubleSquareBrackets_BringBack = s.Replace(ReplaceDoubleBracketsString, "]]")
    End Function

    ''' <summary>
    ''' Drops spaces that follow another space, "(", "{", CR, LF or tab, or that precede "(" or "{",
    ''' or sit in ".[" or "]." joins, and never touches text inside brackets. "Sum ( [A] )" becomes
    ''' "Sum([A] )". Empty or blank input throws when index 0 is read, and that exception is not
    ''' caught.
    ''' </summary>
    Public Shared Function RemoveExtraBlanks(ByVal mySelectString As String) As String
        Dim myWork As String = mySelectString.Trim
        Dim myWork2 As String = ""
        myWork = DoubleSquareBrackets_Remove(myWork)
        Dim c1, c2, c3 As Char
        Dim myCheckBlanks As Boolean = True
        Dim myInBrackets As Boolean = False
        ' Index 0 is copied before the loop, so a leading "[" must set the bracket state here.
        If myWork(0) = "[" Then myInBrackets = True
        myWork2 = myWork(0)
        ' Neighbours c2 and c3 come from the unmodified source, so in "a  b" the first space sees
        ' "a" and is kept, while the second sees a space and is dropped.
        For i As Integer = 1 To myWork.Length - 2
            c1 = myWork(i)
            c2 = myWork(i - 1)
            c3 = myWork(i + 1)
            ' Inside brackets every character is copied verbatim, so names like [Sales Amount]
            ' keep their spaces.
            If myInBrackets AndAlso c1 <> "]" Then
                myWork2 = myWork2 & c1
            Else
                If c1 = "[" Then
                    myInBrackets = True
                    myWork2 = myWork2 & c1
                ElseIf c1 = "]" Then
                    myInBrackets = False
                    myWork2 = myWork2 & c1
                ElseIf c1 = " " Then
                    ' Each empty branch drops the space by not appending it; only the final Else
                    ' keeps it.
                    If (c1 = " " AndAlso c2 = " ") Then
                    ElseIf (c1 = " " AndAlso c2 = "(") Then
                    ElseIf (c1 = " " AndAlso c2 = "{") Then
                    ElseIf (c1 = " " AndAlso (c2 = vbCr OrElse c2 = vbLf)) Then
                    ElseIf (c1 = " " AndAlso c2 = vbTab) Then
                    ElseIf (c1 = " " AndAlso c3 = "(") Then
                    ElseIf (c1 = " " AndAlso c3 = "{") Then
                    ElseIf (c1 = " " AndAlso c3 = "[" AndAlso c2 = ".") Then
                    ElseIf (c1 = " " AndAlso c3 = "." AndAlso c2 = "]") Then
                    Else
                        myWork2 = myWork2 & c1
                    End If
                Else
                    myWork2 = myWork2 & c1
                End If
            End If
        Next
        ' The last character is appended without any rule applied; a one-character input is
        ' already in myWork2 and is not added twice.
        If myWork.Length > 1 Then myWork2 = myWork2 & myWork(myWork.Length - 1)
        myWork2 = DoubleSquareBrackets_BringBack(myWork2)
        Return myWork2
    End Function
End Class
