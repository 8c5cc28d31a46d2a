' Reformats an MDX query string into a multi-line layout. Comments are removed, clause keywords
' and brackets are put on their own lines, comparison operators get spaces around them, and named
' axes are rewritten to the ON AXIS(n) form. The single shared function runs the text through a
' fixed chain of replace passes. It first hides "CPGO" and "]]" behind placeholders so those
' passes cannot alter them, and restores both at the end. A loop repeats the line-splitting pass
' until no kept line ends in "(" with other text before it.
Imports GarroTix.Connectors.MSOlap80.GarroTixAnalysisServices2000
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.CommonRoutines


Partial Public Class CommonRoutines
    ''' <summary>
    ''' Takes the raw MDX text and returns the formatted text; every step reassigns TokenString, so
    ''' the order of the passes below decides the result.
    ''' </summary>
    Public Shared Function FormatMdxSyntax(ByVal InputMDXCommand As String) As String
        Dim TokenString As String
        Dim i As Integer
        Dim SyntaxTokens As String()
        Dim ProcessingComplete As Boolean

        TokenString = Trim(InputMDXCommand)
        TokenString = RemoveMDXComments(TokenString)

        TokenString = StripMultipleTokens(TokenString, vbCrLf)
        TokenString = StripMultipleTokens(TokenString, vbTab)

        ' The flag records whether the input held the "CPGO" marker; the closing restore step
        ' checks the text again instead of reading this flag.
        Dim InputContainsCPGO As Boolean = TokenString.Contains("CPGO")

        If InputContainsCPGO Then
            TokenString = TokenString.Replace("CPGO", "@€@€@")
        End If

        ' Hides "]]" behind a placeholder before any keyword or bracket pass runs, so the doubled
        ' closing bracket stays intact; it is restored after the loop.
        TokenString = TokenString.Replace("]]", "1CPBRCSCP9")
        TokenString = Trim(ReplaceIfToken(TokenString, "ON COLUMNS", "ON AXIS(0)", True))
        TokenString = Trim(ReplaceIfToken(TokenString, "ON ROWS", "ON AXIS(1)", True))
        TokenString = Trim(ReplaceIfToken(TokenString, "ON PAGES", "ON AXIS(2)", True))
        TokenString = Trim(ReplaceIfToken(TokenString, "ON SECTIONS", "ON AXIS(3)", True))
        TokenString = Trim(ReplaceIfToken(TokenString, "ON CHAPTERS", "ON AXIS(4)", True))

        ' Counts down from 127 so longer axis numbers are rewritten first: counting up, " ON 1"
        ' would match the start of " ON 12" and give "ON AXIS(1)2".
        For i = 127 To 0 Step -1
            TokenString = Trim(Replace(TokenString, " ON " & CStr(i), " ON AXIS(" & CStr(i) & ")", , , vbTextCompare))
            TokenString = Trim(Replace(TokenString, vbCrLf & "ON " & CStr(i), " ON AXIS(" & CStr(i) & ")", , , vbTextCompare))
        Next

        ' A "|" marks a future line break, so "WITH|" breaks after the keyword while "|AS|" breaks
        ' on both sides.
        TokenString = Trim(ReplaceIfToken(TokenString, "with", "WITH|", True))
        TokenString = Trim(ReplaceIfToken(TokenString, "as", "|AS|", True))
        TokenString = Trim(ReplaceIfToken(TokenString, "set", "|SET|", True))
        TokenString = Trim(ReplaceIfToken(TokenString, "member", "|MEMBER|", True))
        TokenString = Trim(ReplaceIfToken(TokenString, "select", "|SELECT|", True))
        TokenString = Trim(ReplaceIfToken(TokenString, "non empty", "|NON EMPTY|", True))
        TokenString = Trim(ReplaceIfToken(TokenString, "on axis", "|ON AXIS", True))
        TokenString = Trim(ReplaceIfToken(TokenString, "from", "|FROM|", True))
        TokenString = Trim(ReplaceIfToken(TokenString, "where", "|WHERE|", True))
        TokenString = Trim(ReplaceIfToken(TokenString, "and", "|AND|", True))
        TokenString = Trim(ReplaceIfToken(TokenString, "and not", "|AND NOT|", True))
        TokenString = Trim(ReplaceIfToken(TokenString, "or", "|OR|", True))
        TokenString = Trim(ReplaceIfToken(TokenString, "or not", "|OR NOT|", True))
        TokenString = Trim(ReplaceIfToken(TokenString, "case", "|CASE|", True))
        TokenString = Trim(ReplaceIfToken(TokenString, "end", "|END|", True))
        ' WHEN and THEN get no "|" marker, so they do not add a line break of their own.
        TokenString = Trim(ReplaceIfToken(TokenString, "when", "WHEN", True))
        TokenString = Trim(ReplaceIfToken(TokenString, "then", "THEN", True))
        ' Collapses runs of "|" left where adjacent keywords each added a marker, so they give one
        ' break and not several blank lines.
        TokenString = StripMultipleTokens(TokenString, "|")

        ProcessingComplete = False

        ' ProcessingComplete is set True at the start of each pass and cleared only by the check
        ' in the second inner loop, so the loop ends on the first pass that clears nothing.
        Do Until ProcessingComplete

            ProcessingComplete = True
            ' Named axes are restored first, so the parenthesis splitting below cannot break
            ' "AXIS(0)" across lines; the named forms are turned back into AXIS(n) after the
            ' split.
            TokenString = Trim(Replace(TokenString, "ON AXIS(0)", "ON COLUMNS"))
            TokenString = Trim(Replace(TokenString, "ON AXIS(1)", "ON ROWS"))
            TokenString = Trim(Replace(TokenString, "ON AXIS(2)", "ON PAGES"))
            TokenString = Trim(Replace(TokenString, "ON AXIS(3)", "ON SECTIONS"))
            TokenString = Trim(Replace(TokenString, "ON AXIS(4)", "ON CHAPTERS"))
            TokenString = Trim(Replace(TokenString, Chr(9), " ", , , vbTextCompare))
            ' CRLF and LF are first turned into "|" and then every "|" into CRLF, so keyword
            ' markers and existing line breaks end up as one kind of separator before splitting.
            TokenString = Trim(Replace(TokenString, Chr(13) & Chr(10), "|", , , vbTextCompare))
            TokenString = Trim(Replace(TokenString, Chr(13), "", , , vbTextCompare))
            TokenString = Trim(Replace(TokenString, Chr(10), "|", , , vbTextCompare))
            TokenString = StripMultipleTokens(TokenString, "|")
            TokenString = Replace(TokenString, "|", Chr(13) & Chr(10), , , vbTextCompare)
            TokenString = StripMultipleTokens(TokenString, vbCrLf)
            TokenString = StripMultipleTokens(TokenString, vbCr)
            TokenString = StripMultipleTokens(TokenString, vbLf)
            SyntaxTokens = Split(TokenString, vbCrLf)

            For i = LBound(SyntaxTokens) To UBound(SyntaxTokens)
                SyntaxTokens(i) = Trim(StripLeadingTokens(SyntaxTokens(i), vbCrLf))
                SyntaxTokens(i) = Trim(StripLeadingTokens(SyntaxTokens(i), vbTab))
                SyntaxTokens(i) = Trim(StripLeadingTokens(SyntaxTokens(i), " "))
                ' Two-character operators are hidden behind "||...||" placeholders before "=", ">"
                ' and "<" are spaced out. For example, "a<=b" becomes "a ||less or equal|| b",
                ' survives the "=" pass unchanged, and ends as "a  <=  b".
                SyntaxTokens(i) = Trim(Replace(SyntaxTokens(i), "<>", " ||different|| "))
                SyntaxTokens(i) = Trim(Replace(SyntaxTokens(i), "<=", " ||less or equal|| "))
                SyntaxTokens(i) = Trim(Replace(SyntaxTokens(i), ">=", " ||more or equal|| "))
                SyntaxTokens(i) = Trim(Replace(SyntaxTokens(i), "=", " = "))
                SyntaxTokens(i) = Trim(Replace(SyntaxTokens(i), ">", " > "))
                SyntaxTokens(i) = Trim(Replace(SyntaxTokens(i), "<", " < "))
                SyntaxTokens(i) = Trim(Replace(SyntaxTokens(i), "||different||", " <> "))
                SyntaxTokens(i) = Trim(Replace(SyntaxTokens(i), "||less or equal||", " <= "))
                SyntaxTokens(i) = Trim(Replace(SyntaxTokens(i), "||more or equal||", " >= "))

                ' Each "(" and ")" handled by ReplaceIfToken, and every "{" and "}", is given its
                ' own line; the repeated CRLFs this leaves between neighbouring brackets are
                ' collapsed on the next line.
                SyntaxTokens(i) = Trim(ReplaceIfToken(SyntaxTokens(i), "(", vbCrLf & "(" & vbCrLf, True))
                SyntaxTokens(i) = Trim(ReplaceIfToken(SyntaxTokens(i), ")", vbCrLf & ")" & vbCrLf, True))
                SyntaxTokens(i) = Trim(Replace(SyntaxTokens(i), "{", vbCrLf & "{" & vbCrLf, , , vbTextCompare))
                SyntaxTokens(i) = Trim(Replace(SyntaxTokens(i), "}", vbCrLf & "}" & vbCrLf, , , vbTextCompare))
                SyntaxTokens(i) = StripMultipleTokens(SyntaxTokens(i), vbCrLf)
            Next

            TokenString = Join(SyntaxTokens, vbCrLf)
            TokenString = StripMultipleTokens(TokenString, vbCrLf)
            TokenString = Trim(ReplaceIfToken(TokenString, "ON COLUMNS", "ON AXIS(0)", True))
            TokenString = Trim(ReplaceIfToken(TokenString, "ON ROWS", "ON AXIS(1)", True))
            TokenString = Trim(ReplaceIfToken(TokenString, "ON PAGES", "ON AXIS(2)", True))
            TokenString = Trim(ReplaceIfToken(TokenString, "ON SECTIONS", "ON AXIS(3)", True))
            TokenString = Trim(ReplaceIfToken(TokenString, "ON CHAPTERS", "ON AXIS(4)", True))
            SyntaxTokens = Split(TokenString, vbCrLf)

            ' TokenString is rebuilt from scratch, holding only the non-empty lines of this pass,
            ' each ending in CRLF.
            TokenString = ""

            For i = LBound(SyntaxTokens) To UBound(SyntaxTokens)

                ' A line holding a single space is wrapped as "|| ||", so the strips below leave
                ' it alone and the length check keeps it; the "||" is removed after the loop.
                If SyntaxTokens(i).Length = 1 Then
                    If SyntaxTokens(i) = " " Then
                        SyntaxTokens(i) = "||" & SyntaxTokens(i) & "||"
                    End If

                End If

                SyntaxTokens(i) = StripLeadingTokens(SyntaxTokens(i), vbCrLf)
                SyntaxTokens(i) = StripLeadingTokens(SyntaxTokens(i), vbCr)
                SyntaxTokens(i) = StripLeadingTokens(SyntaxTokens(i), vbLf)
                SyntaxTokens(i) = StripLeadingTokens(SyntaxTokens(i), vbTab)
                SyntaxTokens(i) = StripLeadingTokens(SyntaxTokens(i), " ")

                SyntaxTokens(i) = StripTrailingTokens(SyntaxTokens(i), vbCrLf)
                SyntaxTokens(i) = StripTrailingTokens(SyntaxTokens(i), vbCr)
                SyntaxTokens(i) = StripTrailingTokens(SyntaxTokens(i), vbLf)
                SyntaxTokens(i) = StripTrailingTokens(SyntaxTokens(i), vbTab)
                SyntaxTokens(i) = StripTrailingTokens(SyntaxTokens(i), " ")


                If Len(Trim(SyntaxTokens(i))) > 0 Then

                    TokenString = TokenString & SyntaxTokens(i) & vbCrLf

                    ' A line ending in "(" that is not a lone "(" still has a bracket left to
                    ' split, so another pass is forced.
                    If SyntaxTokens(i) <> "(" And Right(SyntaxTokens(i), 1) = "(" Then
                        ProcessingComplete = False
                    End If

                End If

            Next

        Loop

        ' The "]]" placeholder is restored only once the loop is done, then the "||" wrappers are
        ' removed.
        TokenString = TokenString.Replace("1CPBRCSCP9", "]]")
        TokenString = TokenString.Replace("||", "")


        TokenString = FormatTabCharacters(TokenString)

        ' Cell property names are each moved to a new line after tab formatting; RemoveEmptyLines
        ' then drops any blank lines these inserts leave.
        TokenString = TokenString.Replace("CELL PROPERTIES VALUE", vbCrLf & "CELL PROPERTIES VALUE")
        TokenString = TokenString.Replace("FORE_COLOR", vbCrLf & "FORE_COLOR")
        TokenString = TokenString.Replace("BACK_COLOR", vbCrLf & "BACK_COLOR")
        TokenString = TokenString.Replace("FORMATTED_VALUE", vbCrLf & "FORMATTED_VALUE")
        TokenString = TokenString.Replace("FORMAT_STRING", vbCrLf & "FORMAT_STRING")
        TokenString = TokenString.Replace("FONT_NAME", vbCrLf & "FONT_NAME")
        TokenString = TokenString.Replace("FONT_SIZE", vbCrLf & "FONT_SIZE")
        TokenString = TokenString.Replace("FONT_FLAGS", vbCrLf & "FONT_FLAGS")

        TokenString = RemoveEmptyLines(TokenString)

        ' The hidden "CPGO" marker comes back on a line of its own, after RemoveEmptyLines, so the
        ' breaks added around it are not removed.
        If (TokenString.Contains("@€@€@")) Then
            TokenString = TokenString.Replace("@€@€@", vbCrLf + "CPGO" + vbCrLf)

        End If

        Return TokenString

    End Function


End Class
