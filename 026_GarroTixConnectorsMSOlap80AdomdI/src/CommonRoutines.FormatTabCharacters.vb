' Reformats an MDX query string for display so that brackets, braces, clause keywords and axis
' clauses sit on lines of their own, each indented by nesting depth. The text first goes through
' RemoveMDXComments, then through split, rewrite and join passes over an array of lines:
' parentheses and braces are broken out, keywords such as WITH, SET, MEMBER, AS, FOR, CONDITION
' and CELL CALCULATION are upper-cased and isolated, blank lines are collapsed, FormatQuotedItems
' runs, and axis fragments and lone commas are glued back together. A last pass walks the lines
' with a depth counter and two flags to prepend tabs. StripMultipleTokens then runs and every tab
' becomes four spaces. Each pass relies on the line layout left by the one before it, so
' reordering them changes the output.
Partial Public Class CommonRoutines

#Region "Format MDX Query"
   'used to change the spaces of a MDX to tabs
   Private Shared Function FormatTabCharacters(ByVal InputString As String) As String
       ' StopIndex does double duty: it holds InStr positions in the blank-line loops and is the
       ' index of every For loop, so its value never carries over from one pass to the next.
       Dim StopIndex As Integer
       Dim ResultStrings() As String
       Dim TempString, ResultString As String
       ' TabCount is the indentation depth used only in the last pass; CurrentChar serves only as
       ' the counter of the repeat loop in the ON AXIS merge.
       Dim TabCount, CurrentChar As Integer
       Dim TestToken As String
       ' The two flags record whether the last bracket or brace line seen in the indentation pass
       ' was an opener (bWithCellCalculationFunction) or a closer (bSetMemberFunction); keyword
       ' and axis lines clear both.
       Dim bWithCellCalculationFunction, bSetMemberFunction As Boolean

       ' Blank or whitespace-only input returns an empty string at once; Trim of Nothing yields an
       ' empty string, so Nothing input also ends here.
       If Len(Trim(InputString)) = 0 Then
           Return ""
       Else
           ' The function's own name serves as the working string until the final result is
           ' assembled; whatever it holds when the function ends is what the caller receives.
           FormatTabCharacters = RemoveMDXComments(InputString)

           'Remove all multiple empty lines
           StopIndex = InStr(1, FormatTabCharacters, ControlChars.CrLf + ControlChars.CrLf, CompareMethod.Text)
           ' Replace makes one left-to-right pass and does not rescan its own output, so a run of
           ' blank lines needs repeated passes: three CRLFs become two after the first Replace and
           ' one after the second, hence the loop until InStr finds no pair.
           Do While StopIndex > 0
               FormatTabCharacters = Replace(FormatTabCharacters, ControlChars.CrLf + ControlChars.CrLf, ControlChars.CrLf)
               StopIndex = InStr(1, FormatTabCharacters, ControlChars.CrLf + ControlChars.CrLf, CompareMethod.Text)
           Loop

           'Break mdx everywhere there is a carriage return or where a special character
           'is encountered where a tab character should follow it
           FormatTabCharacters = Replace(FormatTabCharacters, ControlChars.CrLf, "|")
           ' Each CRLF became a pipe before this split, so every element is one source line; a
           ' pipe already present in the query text also becomes a split point.
           ResultStrings = Split(FormatTabCharacters, "|")

           ' First pass, per source line: wipe existing indentation and put parentheses and braces
           ' on lines of their own by wrapping them in CRLFs, which stay inside the element until
           ' the array is later split on CRLF.
           For StopIndex = LBound(ResultStrings) To UBound(ResultStrings)
               'remove any tabs in the formatted mdx that already exist
               ResultStrings(StopIndex) = Trim(Replace(ResultStrings(StopIndex), vbTab, ""))
               ResultStrings(StopIndex) = Trim(Replace(ResultStrings(StopIndex), ControlChars.CrLf, ""))

               'request a bracket to start a new line if one isnt present
               If StopIndex > LBound(ResultStrings) Then
                   ' A line holding both '[' and '(' is treated as containing a bracketed member
                   ' name such as [Net (Adj)], so its '(' stays inline; otherwise '(' is broken
                   ' out unless the previous element, already processed in this loop, ends with
                   ' '['.
                   If InStr(1, ResultStrings(StopIndex), "[", CompareMethod.Text) > 0 And InStr(1, ResultStrings(StopIndex), "(", CompareMethod.Text) > 0 Then
                       'Dont do anything beacause the original code has a bracket at the beginning of a member
                   ElseIf Not Right(ResultStrings(StopIndex - 1), 1) = "[" Then
                       ' For example 'IIF(a,b)' on a line without '[' becomes 'IIF', CRLF, '(',
                       ' CRLF, 'a,b)' before the ')' step runs on it.
                       ResultStrings(StopIndex) = Trim(Replace(ResultStrings(StopIndex), "(", ControlChars.CrLf + "(" + ControlChars.CrLf))
                   End If
               Else
                   ' The first element skips both exceptions, so every '(' in it is broken out,
                   ' even one inside a bracketed name.
                   ResultStrings(StopIndex) = Trim(Replace(ResultStrings(StopIndex), "(", ControlChars.CrLf + "(" + ControlChars.CrLf))
               End If

               If StopIndex < UBound(ResultStrings) Then
                   ' The same exception applies to ')': a line with both '[' and '(' keeps it
                   ' inline, and otherwise the break is skipped only when the next element starts
                   ' with ']'; that next element has not been trimmed yet, so leading spaces there
                   ' defeat the check.
                   If InStr(1, ResultStrings(StopIndex), "[", CompareMethod.Text) > 0 And InStr(1, ResultStrings(StopIndex), "(", CompareMethod.Text) > 0 Then
                       'Dont do anything beacause the original code has a bracket at the end of a member
                   ElseIf Not Left(ResultStrings(StopIndex + 1), 1) = "]" Then
                       ResultStrings(StopIndex) = Trim(Replace(ResultStrings(StopIndex), ")", ControlChars.CrLf + ")" + ControlChars.CrLf))
                   End If
               Else
                   ' The last element has no successor to inspect, so every ')' in it is broken
                   ' out.
                   ResultStrings(StopIndex) = Trim(Replace(ResultStrings(StopIndex), ")", ControlChars.CrLf + ")" + ControlChars.CrLf))
               End If

               ' Braces are broken out on every line with no exceptions; 'SELECT {[A]} ON COLUMNS'
               ' ends up, after the later CRLF split and trims, as 'SELECT', '{', '[A]', '}', 'ON
               ' COLUMNS'.
               ResultStrings(StopIndex) = Trim(Replace(ResultStrings(StopIndex), "{", ControlChars.CrLf + "{" + ControlChars.CrLf))
               ResultStrings(StopIndex) = Trim(Replace(ResultStrings(StopIndex), "}", ControlChars.CrLf + "}" + ControlChars.CrLf))
           Next

           'Send each resultstring element through a filter
           ResultString = Join(ResultStrings, "|")
           ' Joining on a pipe and splitting again gives back the same one-element-per-source-line
           ' array; the CRLFs inserted above remain embedded in the elements.
           ResultStrings = Split(ResultString, "|")
           ' Second pass over the same elements: isolate '/' and upper-case and isolate keywords,
           ' whether they sit mid-line, at the start, at the end or make up the whole element.
           For StopIndex = LBound(ResultStrings) To UBound(ResultStrings)
               ResultStrings(StopIndex) = Trim(ResultStrings(StopIndex))

               ' An element starting with '/' gets a line break right after that character, so the
               ' rest of the element moves to the next line.
               If Left(ResultStrings(StopIndex), 1) = "/" Then
                   ResultStrings(StopIndex) = "/" + ControlChars.CrLf + Mid(ResultStrings(StopIndex), 2)
               End If

               ResultStrings(StopIndex) = Trim(ResultStrings(StopIndex))
               ' Keywords with spaces on both sides are upper-cased and moved to their own line,
               ' but only when IsValidWord accepts the spaced word from position 1;
               ' CompareMethod.Text lets Replace match any letter case. For 'x as y' the element
               ' becomes 'x', CRLF, ' AS ', CRLF, 'y'; WITH gets a break only after it.
               If IsValidWord(ResultStrings(StopIndex), " with ", 1) Then ResultStrings(StopIndex) = Replace(ResultStrings(StopIndex), " with ", " WITH " + ControlChars.CrLf, 1, -1, CompareMethod.Text)
               If IsValidWord(ResultStrings(StopIndex), " set ", 1) Then ResultStrings(StopIndex) = Replace(ResultStrings(StopIndex), " set ", ControlChars.CrLf + " SET " + ControlChars.CrLf, 1, -1, CompareMethod.Text)
               If IsValidWord(ResultStrings(StopIndex), " member ", 1) Then ResultStrings(StopIndex) = Replace(ResultStrings(StopIndex), " member ", ControlChars.CrLf + " MEMBER " + ControlChars.CrLf, 1, -1, CompareMethod.Text)
               If IsValidWord(ResultStrings(StopIndex), " as ", 1) Then ResultStrings(StopIndex) = Replace(ResultStrings(StopIndex), " as ", ControlChars.CrLf + " AS " + ControlChars.CrLf, 1, -1, CompareMethod.Text)
               If IsValidWord(ResultStrings(StopIndex), " cell calculation ", 1) Then ResultStrings(StopIndex) = Replace(ResultStrings(StopIndex), " cell calculation ", ControlChars.CrLf + " CELL CALCULATION " + ControlChars.CrLf, 1, -1, CompareMethod.Text)
               If IsValidWord(ResultStrings(StopIndex), " for ", 1) Then ResultStrings(StopIndex) = Replace(ResultStrings(StopIndex), " for ", ControlChars.CrLf + " FOR " + ControlChars.CrLf, 1, -1, CompareMethod.Text)
               If IsValidWord(ResultStrings(StopIndex), " condition ", 1) Then ResultStrings(StopIndex) = Replace(ResultStrings(StopIndex), " condition ", ControlChars.CrLf + " CONDITION " + ControlChars.CrLf, 1, -1, CompareMethod.Text)
               ' The spaced patterns above miss a keyword at the very start of an element, which
               ' is tested here on the upper-cased prefix; once the prefix matches, Replace acts
               ' on every case-insensitive occurrence of the keyword followed by a space anywhere
               ' in the element.
               If Len(ResultStrings(StopIndex)) >= Len("WITH") Then If UCase(Left(ResultStrings(StopIndex), Len("WITH"))) = "WITH" Then ResultStrings(StopIndex) = Replace(ResultStrings(StopIndex), "with ", "WITH" + ControlChars.CrLf, 1, -1, CompareMethod.Text)
               If Len(ResultStrings(StopIndex)) >= Len("SET") Then If UCase(Left(ResultStrings(StopIndex), Len("SET"))) = "SET" Then ResultStrings(StopIndex) = Replace(ResultStrings(StopIndex), "set ", ControlChars.CrLf + "SET" + ControlChars.CrLf, 1, -1, CompareMethod.Text)
               If Len(ResultStrings(StopIndex)) >= Len("MEMBER") Then If UCase(Left(ResultStrings(StopIndex), Len("MEMBER"))) = "MEMBER" Then ResultStrings(StopIndex) = Replace(ResultStrings(StopIndex), "member ", ControlChars.CrLf + "MEMBER" + ControlChars.CrLf, 1, -1, CompareMethod.Text)
               If Len(ResultStrings(StopIndex)) >= Len("AS") Then If UCase(Left(ResultStrings(StopIndex), Len("AS"))) = "AS" Then ResultStrings(StopIndex) = Replace(ResultStrings(StopIndex), "as ", ControlChars.CrLf + "AS " + ControlChars.CrLf, 1, -1, CompareMethod.Text)
               If Len(ResultStrings(StopIndex)) >= Len("CELL CALCULATION") Then If UCase(Left(ResultStrings(StopIndex), Len("CELL CALCULATION"))) = "CELL CALCULATION" Then ResultStrings(StopIndex) = Replace(ResultStrings(StopIndex), "cell calculation ", ControlChars.CrLf + "CELL CALCULATION" + ControlChars.CrLf, 1, -1, CompareMethod.Text)
               If Len(ResultStrings(StopIndex)) >= Len("FOR") Then If UCase(Left(ResultStrings(StopIndex), Len("FOR"))) = "FOR" Then ResultStrings(StopIndex) = Replace(ResultStrings(StopIndex), "for ", ControlChars.CrLf + "FOR " + ControlChars.CrLf, 1, -1, CompareMethod.Text)
               If Len(ResultStrings(StopIndex)) >= Len("CONDITION") Then If UCase(Left(ResultStrings(StopIndex), Len("CONDITION"))) = "CONDITION" Then ResultStrings(StopIndex) = Replace(ResultStrings(StopIndex), "condition ", ControlChars.CrLf + "CONDITION " + ControlChars.CrLf, 1, -1, CompareMethod.Text)
               ' A keyword ending the element has no trailing space and is tested here; these
               ' tests use > rather than >=, so an element that is exactly the keyword is left to
               ' the exact-match checks further down.
               If Len(ResultStrings(StopIndex)) > Len("WITH") Then If UCase(Right(ResultStrings(StopIndex), Len("WITH"))) = "WITH" Then ResultStrings(StopIndex) = Replace(ResultStrings(StopIndex), " with", " WITH" + ControlChars.CrLf, 1, -1, CompareMethod.Text)
               If Len(ResultStrings(StopIndex)) > Len("SET") Then If UCase(Right(ResultStrings(StopIndex), Len("SET"))) = "SET" Then ResultStrings(StopIndex) = Replace(ResultStrings(StopIndex), " set", ControlChars.CrLf + " SET" + ControlChars.CrLf, 1, -1, CompareMethod.Text)
               If Len(ResultStrings(StopIndex)) > Len("MEMBER") Then If UCase(Right(ResultStrings(StopIndex), Len("MEMBER"))) = "MEMBER" Then ResultStrings(StopIndex) = Replace(ResultStrings(StopIndex), " member", ControlChars.CrLf + " MEMBER" + ControlChars.CrLf, 1, -1, CompareMethod.Text)
               If Len(ResultStrings(StopIndex)) > Len("AS") Then If UCase(Right(ResultStrings(StopIndex), Len("AS"))) = "AS" Then ResultStrings(StopIndex) = Replace(ResultStrings(StopIndex), " as", ControlChars.CrLf + " AS" + ControlChars.CrLf, 1, -1, CompareMethod.Text)
               If Len(ResultStrings(StopIndex)) > Len("CELL CALCULATION") Then If UCase(Right(ResultStrings(StopIndex), Len("CELL CALCULATION"))) = "CELL CALCULATION" Then ResultStrings(StopIndex) = Replace(ResultStrings(StopIndex), " cell calculation", ControlChars.CrLf + " CELL CALCULATION" + ControlChars.CrLf, 1, -1, CompareMethod.Text)
               If Len(ResultStrings(StopIndex)) > Len("FOR") Then If UCase(Right(ResultStrings(StopIndex), Len("FOR"))) = "FOR" Then ResultStrings(StopIndex) = Replace(ResultStrings(StopIndex), " for", ControlChars.CrLf + " FOR" + ControlChars.CrLf, 1, -1, CompareMethod.Text)
               If Len(ResultStrings(StopIndex)) > Len("CONDITION") Then If UCase(Right(ResultStrings(StopIndex), Len("CONDITION"))) = "CONDITION" Then ResultStrings(StopIndex) = Replace(ResultStrings(StopIndex), " condition", ControlChars.CrLf + " CONDITION" + ControlChars.CrLf, 1, -1, CompareMethod.Text)
               ' Replacements such as ' SET ' can leave spaces at the element ends; these loops
               ' peel them off one character at a time, and an all-space element ends as an empty
               ' string.
               Do While Left(ResultStrings(StopIndex), 1) = " " : ResultStrings(StopIndex) = Mid(ResultStrings(StopIndex), 2) : Loop
               Do While Right(ResultStrings(StopIndex), 1) = " " : ResultStrings(StopIndex) = Left(ResultStrings(StopIndex), Len(ResultStrings(StopIndex)) - 1) : Loop

               ResultStrings(StopIndex) = Trim(ResultStrings(StopIndex))
               ' An element that is nothing but a keyword, in any case, is replaced by its
               ' upper-case form wrapped in line breaks; 'set' becomes CRLF, 'SET', CRLF, while
               ' WITH only gets a break after it.
               If UCase(ResultStrings(StopIndex)) = "WITH" Then ResultStrings(StopIndex) = Replace(ResultStrings(StopIndex), "with", "WITH" + ControlChars.CrLf, 1, -1, CompareMethod.Text)
               If UCase(ResultStrings(StopIndex)) = "SET" Then ResultStrings(StopIndex) = Replace(ResultStrings(StopIndex), "set", ControlChars.CrLf + "SET" + ControlChars.CrLf, 1, -1, CompareMethod.Text)
               If UCase(ResultStrings(StopIndex)) = "MEMBER" Then ResultStrings(StopIndex) = Replace(ResultStrings(StopIndex), "member", ControlChars.CrLf + "MEMBER" + ControlChars.CrLf, 1, -1, CompareMethod.Text)
               If UCase(ResultStrings(StopIndex)) = "AS" Then ResultStrings(StopIndex) = Replace(ResultStrings(StopIndex), "as", ControlChars.CrLf + "AS" + ControlChars.CrLf, 1, -1, CompareMethod.Text)
               If UCase(ResultStrings(StopIndex)) = "CELL CALCULATION" Then ResultStrings(StopIndex) = Replace(ResultStrings(StopIndex), "cell calculation", ControlChars.CrLf + "CELL CALCULATION" + ControlChars.CrLf, 1, -1, CompareMethod.Text)
               If UCase(ResultStrings(StopIndex)) = "FOR" Then ResultStrings(StopIndex) = Replace(ResultStrings(StopIndex), "for", ControlChars.CrLf + "FOR" + ControlChars.CrLf, 1, -1, CompareMethod.Text)
               If UCase(ResultStrings(StopIndex)) = "CONDITION" Then ResultStrings(StopIndex) = Replace(ResultStrings(StopIndex), "condition", ControlChars.CrLf + "CONDITION" + ControlChars.CrLf, 1, -1, CompareMethod.Text)
           Next

           'Remove all multiple empty lines
           ResultString = Join(ResultStrings, ControlChars.CrLf)
           ' The inserted CRLF pairs leave empty lines, for example between a ')' break and a
           ' following '{' break, so blank lines are collapsed again before FormatQuotedItems sees
           ' the text.
           StopIndex = InStr(1, ResultString, ControlChars.CrLf + ControlChars.CrLf, CompareMethod.Text)
           Do While StopIndex > 0
               ResultString = Replace(ResultString, ControlChars.CrLf + ControlChars.CrLf, ControlChars.CrLf)
               StopIndex = InStr(1, ResultString, ControlChars.CrLf + ControlChars.CrLf, CompareMethod.Text)
           Loop

           ' FormatQuotedItems gets the single collapsed string; its output is split on CRLF right
           ' after, so any lines it produces take part in the axis merge and the indentation pass.
           ResultString = FormatQuotedItems(ResultString)

           ' From here on each element is a single line, so every bracket, brace or isolated
           ' keyword is an element of its own.
           ResultStrings = Split(ResultString, ControlChars.CrLf)
           For StopIndex = LBound(ResultStrings) To UBound(ResultStrings)
               ' Each line is trimmed before the length checks below compare it with keyword
               ' lengths.
               ResultStrings(StopIndex) = Trim(ResultStrings(StopIndex))
               If Len(ResultStrings(StopIndex)) = Len("WITH") Then If UCase(Left(ResultStrings(StopIndex), Len("WITH"))) = "WITH" Then ResultStrings(StopIndex) = Replace(ResultStrings(StopIndex), "with ", "WITH" + ControlChars.CrLf, 1, -1, CompareMethod.Text)
               If Len(ResultStrings(StopIndex)) = Len("SET") Then If UCase(Left(ResultStrings(StopIndex), Len("SET"))) = "SET" Then ResultStrings(StopIndex) = Replace(ResultStrings(StopIndex), "set ", ControlChars.CrLf + "SET" + ControlChars.CrLf, 1, -1, CompareMethod.Text)
               If Len(ResultStrings(StopIndex)) = Len("MEMBER") Then If UCase(Left(ResultStrings(StopIndex), Len("MEMBER"))) = "MEMBER" Then ResultStrings(StopIndex) = Replace(ResultStrings(StopIndex), "member ", ControlChars.CrLf + "MEMBER" + ControlChars.CrLf, 1, -1, CompareMethod.Text)
               If Len(ResultStrings(StopIndex)) = Len("AS") Then If UCase(Left(ResultStrings(StopIndex), Len("AS"))) = "AS" Then ResultStrings(StopIndex) = Replace(ResultStrings(StopIndex), "as ", ControlChars.CrLf + "AS " + ControlChars.CrLf, 1, -1, CompareMethod.Text)
               If Len(ResultStrings(StopIndex)) = Len("CELL CALCULATION") Then If UCase(Left(ResultStrings(StopIndex), Len("CELL CALCULATION"))) = "CELL CALCULATION" Then ResultStrings(StopIndex) = Replace(ResultStrings(StopIndex), "cell calculation ", ControlChars.CrLf + "CELL CALCULATION" + ControlChars.CrLf, 1, -1, CompareMethod.Text)
               If Len(ResultStrings(StopIndex)) = Len("FOR") Then If UCase(Left(ResultStrings(StopIndex), Len("FOR"))) = "FOR" Then ResultStrings(StopIndex) = Replace(ResultStrings(StopIndex), "for ", ControlChars.CrLf + "FOR " + ControlChars.CrLf, 1, -1, CompareMethod.Text)
               If Len(ResultStrings(StopIndex)) = Len("CONDITION") Then If UCase(Left(ResultStrings(StopIndex), Len("CONDITION"))) = "CONDITION" Then ResultStrings(StopIndex) = Replace(ResultStrings(StopIndex), "condition ", ControlChars.CrLf + "CONDITION " + ControlChars.CrLf, 1, -1, CompareMethod.Text)
           Next

           ResultString = Join(ResultStrings, ControlChars.CrLf)
           ' Joining and re-splitting turns any CRLF inserted by the loop above into separate
           ' elements before the merge pass.
           ResultStrings = Split(ResultString, ControlChars.CrLf)

           For StopIndex = LBound(ResultStrings) To UBound(ResultStrings)
               ' The bracket pass split an axis clause such as 'ON AXIS(1),' into 'ON AXIS', '(',
               ' '1', ')' and ','; an element equal to 'ON AXIS' in any case is glued back to the
               ' three elements after it, plus a fourth when that fourth is ',', and the used
               ' slots are emptied. At least four elements must follow, or the indexing raises an
               ' exception.
               If UCase(ResultStrings(StopIndex)) = "ON AXIS" Then
                   For CurrentChar = 0 To 127
                       If ResultStrings(StopIndex + 4) = "," Then
                           ResultStrings(StopIndex) = ResultStrings(StopIndex) & ResultStrings(StopIndex + 1) & ResultStrings(StopIndex + 2) & ResultStrings(StopIndex + 3) & ResultStrings(StopIndex + 4)
                           ResultStrings(StopIndex + 1) = ""
                           ResultStrings(StopIndex + 2) = ""
                           ResultStrings(StopIndex + 3) = ""
                           ResultStrings(StopIndex + 4) = ""
                       Else
                           ResultStrings(StopIndex) = ResultStrings(StopIndex) & ResultStrings(StopIndex + 1) & ResultStrings(StopIndex + 2) & ResultStrings(StopIndex + 3)
                           ResultStrings(StopIndex + 1) = ""
                           ResultStrings(StopIndex + 2) = ""
                           ResultStrings(StopIndex + 3) = ""
                       End If
                   Next
               Else
                   ' A comma standing alone is appended to the element before it, turning ')' and
                   ' ',' into '),', a form the indentation pass recognises; a lone comma in the
                   ' first element would index position -1 and raise an exception.
                   If ResultStrings(StopIndex) = "," Then
                       ResultStrings(StopIndex - 1) = ResultStrings(StopIndex - 1) & ResultStrings(StopIndex)
                       ResultStrings(StopIndex) = ""
                   End If
               End If
           Next

           ResultString = Join(ResultStrings, ControlChars.CrLf)
           TabCount = 0
           bWithCellCalculationFunction = False
           bSetMemberFunction = False
           ' Slots emptied by the merge survive the join as blank lines; they get tabs like any
           ' other line below and reach StripMultipleTokens at the end.
           ResultStrings = Split(ResultString, ControlChars.CrLf)

           ' The first element is never indented, and a one-element result skips the pass
           ' entirely.
           If UBound(ResultStrings) > LBound(ResultStrings) Then
               For StopIndex = LBound(ResultStrings) + 1 To UBound(ResultStrings)
                   TempString = ResultStrings(StopIndex)

                   ' Depth changes only when the bracket direction changes: a closer decrements
                   ' only if the previous bracket line was not an opener, and an opener increments
                   ' only if the previous one was not a closer. Tracing '{', '(', 'a', ')', '}'
                   ' from depth 0 gives depths 1, 2, 2, 2, 1, because the depth is updated before
                   ' the line's own tabs are added.
                   If TempString = ")" OrElse TempString = ")," OrElse TempString = "}" OrElse TempString = "}," Then
                       If Not bWithCellCalculationFunction Then TabCount = TabCount - 1
                       bWithCellCalculationFunction = False
                       bSetMemberFunction = True
                   ElseIf TempString = "(" OrElse TempString = "(," OrElse TempString = "{" OrElse TempString = "{," Then
                       'increment the number of tabs that are to be added
                       If Not bSetMemberFunction Then TabCount = TabCount + 1
                       bWithCellCalculationFunction = True
                       bSetMemberFunction = False
                   ElseIf TempString = "WITH" OrElse TempString = "MEMBER" OrElse TempString = "SET" OrElse TempString = "SELECT" OrElse TempString = "FROM" OrElse TempString = "WHERE" OrElse TempString = "CELL PROPERTIES" OrElse TempString = "AS" OrElse TempString = "ON COLUMNS" OrElse TempString = "ON ROWS" OrElse TempString = "ON PAGES" OrElse TempString = "ON SECTIONS" OrElse TempString = "ON CHAPTERS" OrElse TempString = "DIMENSION PROPERTIES" Then
                       ' Clause keywords start at the left margin: depth and both flags are reset.
                       ' These exact, case-sensitive comparisons match only the upper-case
                       ' spellings produced by the earlier passes.
                       TabCount = 0
                       bWithCellCalculationFunction = False
                       bSetMemberFunction = False
                   ElseIf TempString = "ON AXIS(0)" OrElse TempString = "ON AXIS(1)" OrElse TempString = "ON AXIS(2)" OrElse TempString = "ON AXIS(3)" OrElse TempString = "ON AXIS(4)" OrElse TempString = "ON AXIS(5)" OrElse TempString = "ON AXIS(6)" OrElse TempString = "ON AXIS(7)" OrElse TempString = "ON AXIS(8)" OrElse TempString = "ON AXIS(9)" OrElse TempString = "ON AXIS(10)" OrElse TempString = "ON AXIS(11)" OrElse TempString = "ON AXIS(12)" OrElse TempString = "ON AXIS(13)" OrElse TempString = "ON AXIS(14)" OrElse TempString = "ON AXIS(15)" OrElse TempString = "ON AXIS(16)" OrElse TempString = "ON AXIS(17)" OrElse TempString = "ON AXIS(18)" OrElse TempString = "ON AXIS(19)" OrElse TempString = "ON AXIS(20)" OrElse TempString = "ON AXIS(21)" OrElse TempString = "ON AXIS(22)" OrElse TempString = "ON AXIS(23)" OrElse TempString = "ON AXIS(24)" OrElse TempString = "ON AXIS(25)" OrElse TempString = "ON AXIS(26)" OrElse TempString = "ON AXIS(27)" OrElse TempString = "ON AXIS(28)" OrElse TempString = "ON AXIS(29)" OrElse TempString = "ON AXIS(30)" OrElse TempString = "ON AXIS(31)" OrElse TempString = "ON AXIS(32)" OrElse TempString = "ON AXIS(33)" OrElse TempString = "ON AXIS(34)" OrElse TempString = "ON AXIS(35)" OrElse TempString = "ON AXIS(36)" OrElse TempString = "ON AXIS(37)" OrElse TempString = "ON AXIS(38)" OrElse TempString = "ON AXIS(39)" OrElse TempString = "ON AXIS(40)" OrElse TempString = "ON AXIS(41)" OrElse TempString = "ON AXIS(42)" OrElse TempString = "ON AXIS(43)" OrElse TempString = "ON AXIS(44)" OrElse TempString = "ON AXIS(45)" OrElse TempString = "ON AXIS(46)" OrElse TempString = "ON AXIS(47)" OrElse TempString = "ON AXIS(48)" OrElse TempString = "ON AXIS(49)" OrElse TempString = "ON AXIS(50)" OrElse TempString = "ON AXIS(51)" OrElse TempString = "ON AXIS(52)" OrElse TempString = "ON AXIS(53)" OrElse TempString = "ON AXIS(54)" OrElse TempString = "ON AXIS(55)" OrElse TempString = "ON AXIS(56)" OrElse TempString = "ON AXIS(57)" OrElse TempString = "ON AXIS(58)" OrElse TempString = "ON AXIS(59)" OrElse TempString = "ON AXIS(60)" OrElse TempString = "ON AXIS(61)" OrElse TempString = "ON AXIS(62)" OrElse TempString = "ON AXIS(63)" OrElse TempString = "ON AXIS(64)" OrElse TempString = "ON AXIS(65)" OrElse TempString = "ON AXIS(66)" OrElse TempString = "ON AXIS(67)" OrElse TempString = "ON AXIS(68)" OrElse TempString = "ON AXIS(69)" OrElse TempString = "ON AXIS(70)" OrElse TempString = "ON AXIS(71)" OrElse TempString = "ON AXIS(72)" OrElse TempString = "ON AXIS(73)" OrElse TempString = "ON AXIS(74)" OrElse TempString = "ON AXIS(75)" OrElse TempString = "ON AXIS(76)" OrElse TempString = "ON AXIS(77)" OrElse TempString = "ON AXIS(78)" OrElse TempString = "ON AXIS(79)" OrElse TempString = "ON AXIS(80)" OrElse TempString = "ON AXIS(81)" OrElse TempString = "ON AXIS(82)" OrElse TempString = "ON AXIS(83)" OrElse TempString = "ON AXIS(84)" OrElse TempString = "ON AXIS(85)" OrElse TempString = "ON AXIS(86)" OrElse TempString = "ON AXIS(87)" OrElse TempString = "ON AXIS(88)" OrElse TempString = "ON AXIS(89)" OrElse TempString = "ON AXIS(90)" OrElse TempString = "ON AXIS(91)" OrElse TempString = "ON AXIS(92)" OrElse TempString = "ON AXIS(93)" OrElse TempString = "ON AXIS(94)" OrElse TempString = "ON AXIS(95)" OrElse TempString = "ON AXIS(96)" OrElse TempString = "ON AXIS(97)" OrElse TempString = "ON AXIS(98)" OrElse TempString = "ON AXIS(99)" OrElse TempString = "ON AXIS(100)" OrElse TempString = "ON AXIS(101)" OrElse TempString = "ON AXIS(102)" OrElse TempString = "ON AXIS(103)" OrElse TempString = "ON AXIS(104)" OrElse TempString = "ON AXIS(105)" OrElse TempString = "ON AXIS(106)" OrElse TempString = "ON AXIS(107)" OrElse TempString = "ON AXIS(108)" OrElse TempString = "ON AXIS(109)" OrElse TempString = "ON AXIS(110)" OrElse TempString = "ON AXIS(111)" OrElse TempString = "ON AXIS(112)" OrElse TempString = "ON AXIS(113)" OrElse TempString = "ON AXIS(114)" OrElse TempString = "ON AXIS(115)" OrElse TempString = "ON AXIS(116)" OrElse TempString = "ON AXIS(117)" OrElse TempString = "ON AXIS(118)" OrElse TempString = "ON AXIS(119)" OrElse TempString = "ON AXIS(120)" OrElse TempString = "ON AXIS(121)" OrElse TempString = "ON AXIS(122)" OrElse TempString = "ON AXIS(123)" OrElse TempString = "ON AXIS(124)" OrElse TempString = "ON AXIS(125)" OrElse TempString = "ON AXIS(126)" OrElse TempString = "ON AXIS(127)" Then
                       ' Merged axis clauses 'ON AXIS(0)' through 'ON AXIS(127)' reset the depth
                       ' the same way, and the comma-suffixed forms in the next branch do too; any
                       ' other axis number falls through and keeps the current depth.
                       TabCount = 0
                       bWithCellCalculationFunction = False
                       bSetMemberFunction = False
                   ElseIf TempString = "ON AXIS(0)," OrElse TempString = "ON AXIS(1)," OrElse TempString = "ON AXIS(2)," OrElse TempString = "ON AXIS(3)," OrElse TempString = "ON AXIS(4)," OrElse TempString = "ON AXIS(5)," OrElse TempString = "ON AXIS(6)," OrElse TempString = "ON AXIS(7)," OrElse TempString = "ON AXIS(8)," OrElse TempString = "ON AXIS(9)," OrElse TempString = "ON AXIS(10)," OrElse TempString = "ON AXIS(11)," OrElse TempString = "ON AXIS(12)," OrElse TempString = "ON AXIS(13)," OrElse TempString = "ON AXIS(14)," OrElse TempString = "ON AXIS(15)," OrElse TempString = "ON AXIS(16)," OrElse TempString = "ON AXIS(17)," OrElse TempString = "ON AXIS(18)," OrElse TempString = "ON AXIS(19)," OrElse TempString = "ON AXIS(20)," OrElse TempString = "ON AXIS(21)," OrElse TempString = "ON AXIS(22)," OrElse TempString = "ON AXIS(23)," OrElse TempString = "ON AXIS(24)," OrElse TempString = "ON AXIS(25)," OrElse TempString = "ON AXIS(26)," OrElse TempString = "ON AXIS(27)," OrElse TempString = "ON AXIS(28)," OrElse TempString = "ON AXIS(29)," OrElse TempString = "ON AXIS(30)," OrElse TempString = "ON AXIS(31)," OrElse TempString = "ON AXIS(32)," OrElse TempString = "ON AXIS(33)," OrElse TempString = "ON AXIS(34)," OrElse TempString = "ON AXIS(35)," OrElse TempString = "ON AXIS(36)," OrElse TempString = "ON AXIS(37)," OrElse TempString = "ON AXIS(38)," OrElse TempString = "ON AXIS(39)," OrElse TempString = "ON AXIS(40)," OrElse TempString = "ON AXIS(41)," OrElse TempString = "ON AXIS(42)," OrElse TempString = "ON AXIS(43)," OrElse TempString = "ON AXIS(44)," OrElse TempString = "ON AXIS(45)," OrElse TempString = "ON AXIS(46)," OrElse TempString = "ON AXIS(47)," OrElse TempString = "ON AXIS(48)," OrElse TempString = "ON AXIS(49)," OrElse TempString = "ON AXIS(50)," OrElse TempString = "ON AXIS(51)," OrElse TempString = "ON AXIS(52)," OrElse TempString = "ON AXIS(53)," OrElse TempString = "ON AXIS(54)," OrElse TempString = "ON AXIS(55)," OrElse TempString = "ON AXIS(56)," OrElse TempString = "ON AXIS(57)," OrElse TempString = "ON AXIS(58)," OrElse TempString = "ON AXIS(59)," OrElse TempString = "ON AXIS(60)," OrElse TempString = "ON AXIS(61)," OrElse TempString = "ON AXIS(62)," OrElse TempString = "ON AXIS(63)," OrElse TempString = "ON AXIS(64)," OrElse TempString = "ON AXIS(65)," OrElse TempString = "ON AXIS(66)," OrElse TempString = "ON AXIS(67)," OrElse TempString = "ON AXIS(68)," OrElse TempString = "ON AXIS(69)," OrElse TempString = "ON AXIS(70)," OrElse TempString = "ON AXIS(71)," OrElse TempString = "ON AXIS(72)," OrElse TempString = "ON AXIS(73)," OrElse TempString = "ON AXIS(74)," OrElse TempString = "ON AXIS(75)," OrElse TempString = "ON AXIS(76)," OrElse TempString = "ON AXIS(77)," OrElse TempString = "ON AXIS(78)," OrElse TempString = "ON AXIS(79)," OrElse TempString = "ON AXIS(80)," OrElse TempString = "ON AXIS(81)," OrElse TempString = "ON AXIS(82)," OrElse TempString = "ON AXIS(83)," OrElse TempString = "ON AXIS(84)," OrElse TempString = "ON AXIS(85)," OrElse TempString = "ON AXIS(86)," OrElse TempString = "ON AXIS(87)," OrElse TempString = "ON AXIS(88)," OrElse TempString = "ON AXIS(89)," OrElse TempString = "ON AXIS(90)," OrElse TempString = "ON AXIS(91)," OrElse TempString = "ON AXIS(92)," OrElse TempString = "ON AXIS(93)," OrElse TempString = "ON AXIS(94)," OrElse TempString = "ON AXIS(95)," OrElse TempString = "ON AXIS(96)," OrElse TempString = "ON AXIS(97)," OrElse TempString = "ON AXIS(98)," OrElse TempString = "ON AXIS(99)," OrElse TempString = "ON AXIS(100)," OrElse TempString = "ON AXIS(101)," OrElse TempString = "ON AXIS(102)," OrElse TempString = "ON AXIS(103)," OrElse TempString = "ON AXIS(104)," OrElse TempString = "ON AXIS(105)," OrElse TempString = "ON AXIS(106)," OrElse TempString = "ON AXIS(107)," OrElse TempString = "ON AXIS(108)," OrElse TempString = "ON AXIS(109)," OrElse TempString = "ON AXIS(110)," OrElse TempString = "ON AXIS(111)," OrElse TempString = "ON AXIS(112)," OrElse TempString = "ON AXIS(113)," OrElse TempString = "ON AXIS(114)," OrElse TempString = "ON AXIS(115)," OrElse TempString = "ON AXIS(116)," OrElse TempString = "ON AXIS(117)," OrElse TempString = "ON AXIS(118)," OrElse TempString = "ON AXIS(119)," OrElse TempString = "ON AXIS(120)," OrElse TempString = "ON AXIS(121)," OrElse TempString = "ON AXIS(122)," OrElse TempString = "ON AXIS(123)," OrElse TempString = "ON AXIS(124)," OrElse TempString = "ON AXIS(125)," OrElse TempString = "ON AXIS(126)," OrElse TempString = "ON AXIS(127)," Then
                       TabCount = 0
                       bWithCellCalculationFunction = False
                       bSetMemberFunction = False
                   End If
                   ' More closers than openers would drive the depth below zero; clamping keeps
                   ' StrDup from receiving a negative count, which it rejects.
                   If TabCount < 0 Then TabCount = 0

                   ' Earlier lines already carry their tabs, so tabs are stripped before
                   ' comparing; a line holding only a quote, or a quote and a comma, right after a
                   ' ')' or '}' line drops from depth 1 to 0, and that lower depth carries on to
                   ' the lines after it.
                   TestToken = Replace(ResultStrings(StopIndex), vbTab, "")
                   If TestToken = "'" OrElse TestToken = "'," Then
                       If StopIndex > 0 Then
                           If Replace(ResultStrings(StopIndex - 1), vbTab, "") = ")" Or Replace(ResultStrings(StopIndex - 1), vbTab, "") = "}" Then
                               If TabCount = 1 Then TabCount = TabCount - 1
                           End If
                       End If
                   End If

                   ' StrDup with a count of 0 gives an empty string, so depth-0 lines get no
                   ' prefix; depth 2 prefixes two tabs, which turn into eight spaces at the end.
                   ResultStrings(StopIndex) = StrDup(TabCount, vbTab) + ResultStrings(StopIndex)
               Next
           End If

           ' The result goes back into the function name so that StripMultipleTokens and the tab
           ' conversion work on the final joined text.
           FormatTabCharacters = Join(ResultStrings, ControlChars.CrLf)

           'Remove all multiple Tabbed lines
           FormatTabCharacters = StripMultipleTokens(FormatTabCharacters, ControlChars.CrLf)

           ' Every tab, including those just added for indentation, becomes four spaces, so the
           ' returned text holds no tab characters and indentation level n shows as 4n spaces.
           FormatTabCharacters = Replace(FormatTabCharacters, vbTab, StrDup(4, " "c))
       End If
   End Function

#End Region

End Class
