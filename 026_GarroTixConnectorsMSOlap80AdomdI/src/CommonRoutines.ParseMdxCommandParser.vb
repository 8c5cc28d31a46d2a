' Splits an MDX query into its WITH, SELECT, FROM, WHERE and CELL PROPERTIES clauses and stores
' them on a QueryMDXParser result, then breaks the SELECT clause into per-axis set expressions.
' Axis names and bare axis numbers are first rewritten into one "ON AXIS(n)" form, so later steps
' search for a single pattern. Clause boundaries come from FindMDXTokenPosition with InStrRev
' fallbacks, and each clause is cut out between its neighbours' positions, so every keyword
' position must be found before any slicing. The axis slices are then reordered by axis number and
' rejoined into the final SELECT clause.
Imports GarroTix.Connectors.Common

Imports GarroTix.Connectors.Data

Imports GarroTix.UnifiedModel.ProjectStructure.Common

Imports GarroTix.UnifiedModel.Store

Partial Public Class CommonRoutines

    ''' <summary>
    ''' Fills MyQueryResult in stages: SourceMdx after normalisation, then the five raw clauses,
    ''' then Axis0Clause, Axis1Clause and a rebuilt SelectClause. The outer Catch swallows any
    ''' exception, so the caller gets no error and sees only the fields that were set before the
    ''' failure.
    ''' </summary>
    Public Shared Sub ParseMdxCommand(ByVal MyMdxCommand As String, ByRef MyQueryResult As QueryMDXParser)

        Try

            Dim MySelectPos As Integer

            Dim MyFromPos As Integer

            Dim MyQueryPos As Integer

            Dim MyWhereCommand As String

            Dim MyFromCommand As String = ""

            Dim MySelectCommand As String

            Dim MyWithCommand As String

            Dim MyCellPropertiesCommand As String

            Dim MyCellPropertiesPos As Integer

            Dim Axis() As String = Nothing

            Dim MyClausePos As Integer

            Dim MyClauseIdx As Integer

            Dim MyNextClauseIdx As Integer

            Dim MyAxisIdx As Integer

            Dim AxisResult() As String

            Dim MyAxisTokenPos As Integer

            Dim MyAxisEndPos As Integer

            Dim MyColonPos As Integer

            Dim MyWherePos As Integer

            Dim MySelectTempCommand As String

            '<VT:2HPSG1VN533A70HCSDDQ1OLK6A>

            MyMdxCommand = RemoveMDXComments(MyMdxCommand)

            ' Named axes are mapped to their ordinals so the axis loop below treats COLUMNS, ROWS
            ' and numbered axes alike; matching ignores case.
            MyMdxCommand = Trim(Replace(MyMdxCommand, "ON COLUMNS", "ON AXIS(0)", 1, -1, CompareMethod.Text))

            MyMdxCommand = Trim(Replace(MyMdxCommand, "ON ROWS", "ON AXIS(1)", 1, -1, CompareMethod.Text))

            MyMdxCommand = Trim(Replace(MyMdxCommand, "ON PAGES", "ON AXIS(2)", 1, -1, CompareMethod.Text))

            MyMdxCommand = Trim(Replace(MyMdxCommand, "ON SECTIONS", "ON AXIS(3)", 1, -1, CompareMethod.Text))

            MyMdxCommand = Trim(Replace(MyMdxCommand, "ON CHAPTERS", "ON AXIS(4)", 1, -1, CompareMethod.Text))

            ' Counting down matters: " ON 12" must be rewritten before " ON 1" is tried, or it
            ' would become " ON AXIS(1)2". The second replacement handles an ON that starts a new
            ' line and swaps that line break for a space.
            For MyAxisIdx = 127 To 0 Step -1

                MyMdxCommand = Trim(Replace(MyMdxCommand, " ON " & CType(MyAxisIdx, String), " ON AXIS(" & CType(MyAxisIdx, String) & ")", 1, -1, CompareMethod.Text))

                MyMdxCommand = Trim(Replace(MyMdxCommand, vbCrLf & "ON " & CType(MyAxisIdx, String), " ON AXIS(" & CType(MyAxisIdx, String) & ")", 1, -1, CompareMethod.Text))

            Next MyAxisIdx

            MyMdxCommand = OptimizeMdxCommand(MyMdxCommand)

            ' SourceMdx holds the whole normalised query, so it already uses the AXIS(n) spellings
            ' rather than the caller's text.
            MyQueryResult.SourceMdx = MyMdxCommand

            'different tools use different formatting conventions related to SELECT/FROM/WHERE keywords; the expected format is SELECT\r\nFROM\r\nWHERE,

            'but some tools (Crystal Reports, Business Objects grids, Business View Manager, JasperReports etc.) generate instead the format SELECT FROM\r\nWHERE, so

            'we will use InStrRev for DevInfo MDX parsing; the risk of InStrRev is that a weird command could try to utilize, e.g., SELECT AND FROM AND WHERE s in its

            'formatting, which will hopefully not happen

            'Hence,

            '1. consider MySelectPos = InStrRev(MyMdxCommand, "SELECT\r\n")

            '2. consider MySelectPos = InStrRev(MyMdxCommand, "SELECT")

            'otherwise we would break our integration with Business View Manager and Crystal Reports ...

            'be careful of commands with just two spaces between SELECT and FROM - or with

            'no space ending SELECT - on such queries, there is a '\n' instead of a '\r' - but InStrRev covers that case also

            'the goal of all this is to ensure the SELECT clause is detected in almost all cases, irrespective of where the trailing space (or absence thereof) is

            MySelectPos = FindMDXTokenPosition(MyMdxCommand, "SELECT", 1, True, True)

            If MySelectPos = 0 Then

                MySelectPos = InStrRev(MyMdxCommand, "SELECT" & vbCrLf, , CompareMethod.Text)

            End If

            If MySelectPos = 0 Then

                MySelectPos = InStrRev(MyMdxCommand, "SELECT", , CompareMethod.Text)

            End If

            ' FROM gets one more fallback than SELECT and WHERE, for FROM directly followed by an
            ' opening parenthesis.
            MyFromPos = FindMDXTokenPosition(MyMdxCommand, "FROM", 1, True, True)

            If MyFromPos = 0 Then

                MyFromPos = InStrRev(MyMdxCommand, "FROM" & vbCrLf, , CompareMethod.Text)

            End If

            If MyFromPos = 0 Then

                MyFromPos = InStrRev(MyMdxCommand, "FROM(", , CompareMethod.Text)

            End If

            If MyFromPos = 0 Then

                MyFromPos = InStrRev(MyMdxCommand, "FROM", , CompareMethod.Text)

            End If

            MyWherePos = FindMDXTokenPosition(MyMdxCommand, "WHERE", 1, True, True)

            If MyWherePos = 0 Then

                MyWherePos = InStrRev(MyMdxCommand, "WHERE" & vbCrLf, , CompareMethod.Text)

            End If

            If MyWherePos = 0 Then

                MyWherePos = InStrRev(MyMdxCommand, "WHERE", , CompareMethod.Text)

            End If

            ' A result of 0 means the query has no CELL PROPERTIES clause, and the slicing below
            ' relies on that.
            MyCellPropertiesPos = FindMDXTokenPosition(MyMdxCommand, "CELL PROPERTIES", 1, True, True)

            ' The WITH text runs from after the keyword to just before SELECT, so it depends on
            ' MySelectPos found above. Example: in "WITH MEMBER x AS 1 SELECT", SELECT is at 20,
            ' so Mid takes 15 characters from position 5, which trim to "MEMBER x AS 1".
            If UCase(Left$(MyMdxCommand, Len("WITH"))) = UCase("WITH") Then

                MyWithCommand = Trim(Mid$(MyMdxCommand, Len("WITH") + 1, MySelectPos - Len("WITH") - 1))

            Else

                MyWithCommand = ""

            End If

            MyWithCommand = AppendLeadingSpaces(MyWithCommand)

            If MyCellPropertiesPos > 0 Then

                ' CELL PROPERTIES is taken as the tail of the query, so anything written after it
                ' becomes part of this clause.
                MyCellPropertiesCommand = Trim(Mid$(MyMdxCommand, MyCellPropertiesPos + Len("CELL PROPERTIES") + 1))

            Else

                MyCellPropertiesCommand = ""

            End If

            MyCellPropertiesCommand = AppendLeadingSpaces(MyCellPropertiesCommand)

            If MyWherePos > 0 Then

                ' WHERE runs to the end of the query, or stops at CELL PROPERTIES when that comes
                ' after it.
                If MyCellPropertiesPos < 1 Then

                    MyWhereCommand = Trim(Mid$(MyMdxCommand, MyWherePos + Len("WHERE") + 1))

                ElseIf MyCellPropertiesPos > MyWherePos Then

                    MyWhereCommand = Trim(Mid$(MyMdxCommand, MyWherePos + Len("WHERE") + 1, MyCellPropertiesPos - MyWherePos - Len("WHERE") - 1))

                End If

            Else

                MyWhereCommand = ""

            End If

            MyWhereCommand = AppendLeadingSpaces(MyWhereCommand)

            ' FROM ends at WHERE when there is one, else at CELL PROPERTIES, else at the end of
            ' the query. Example: in "SELECT a FROM [Cube] WHERE b", FROM is at 10 and WHERE at
            ' 22, so Mid takes 8 characters from 14, " [Cube] ", trimmed to "[Cube]".
            If MyWherePos > 0 Then

                MyFromCommand = Trim(Mid$(MyMdxCommand, MyFromPos + Len("FROM"), MyWherePos - MyFromPos - Len("FROM")))

            ElseIf MyCellPropertiesPos > 0 Then

                If MyFromPos > 0 Then

                    MyFromCommand = Trim(Mid$(MyMdxCommand, MyFromPos + Len("FROM"), MyCellPropertiesPos - MyFromPos - Len("FROM")))

                End If

            ElseIf MyFromPos > 0 Then

                MyFromCommand = OptimizeMdxCommand(Mid$(MyMdxCommand, MyFromPos + Len("FROM")))

            End If

            MyFromCommand = AppendLeadingSpaces(MyFromCommand)

            If MyFromPos > 0 Then

                ' SELECT stops at FROM; with no FROM it takes the rest of the query.
                MySelectCommand = Trim(Mid$(MyMdxCommand, MySelectPos + Len("SELECT"), MyFromPos - MySelectPos - Len("SELECT")))

            Else

                MySelectCommand = Trim(Mid$(MyMdxCommand, MySelectPos + Len("SELECT")))

            End If

            MySelectCommand = AppendLeadingSpaces(MySelectCommand)

            ' ParseMDXWithCommand is applied only to non-empty WITH text.
            If MyWithCommand <> "" Then

                MyWithCommand = ParseMDXWithCommand(MyWithCommand)

            End If

            MyWithCommand = Trim(MyWithCommand)

            MySelectCommand = Trim(MySelectCommand)

            MyFromCommand = Trim(MyFromCommand)

            MyWhereCommand = Trim(MyWhereCommand)

            MyCellPropertiesCommand = Trim(MyCellPropertiesCommand)

            MyQueryResult.WithClause = MyWithCommand

            MyQueryResult.SelectClause = MySelectCommand

            MyQueryResult.FromClause = MyFromCommand

            MyQueryResult.WhereClause = MyWhereCommand

            MyQueryResult.CellPropertiesClause = MyCellPropertiesCommand

            ' A copy is kept so that a failure in RemoveExtraBlanks falls back to the unreduced
            ' SELECT text instead of ending the parse.
            MySelectTempCommand = MySelectCommand

            Try

                MySelectCommand = MyQueryResult.RemoveExtraBlanks(MySelectCommand)

            Catch eError As Exception

                MySelectCommand = MySelectTempCommand

            End Try

            MyQueryPos = 0

            MyClausePos = 0

            ' Each pass cuts one slice from just after the previous axis's closing parenthesis
            ' through the next "ON AXIS(n)", so a slice holds a set expression followed by its
            ' axis marker. Example: "{a} ON AXIS(0), {b} ON AXIS(1)" yields "{a} ON AXIS(0)" and
            ' ", {b} ON AXIS(1)"; the comma is removed later.
            MyAxisTokenPos = InStr(MyClausePos + 1, MySelectCommand, "ON AXIS(", CompareMethod.Text)

            Do While MyAxisTokenPos > 0

                MyColonPos = 0

                MyAxisEndPos = InStr(MyAxisTokenPos + Len("ON AXIS("), MySelectCommand, ")", CompareMethod.Text)

                ReDim Preserve Axis(MyQueryPos)

                ' From the third slice on, the text up to the first comma is skipped before
                ' cutting, which drops the separator left over from the previous axis.
                If MyQueryPos > 1 Then

                    MyColonPos = InStr(1, Trim(Mid$(MySelectCommand, MyClausePos + 1, MyAxisEndPos - MyClausePos)), ",", CompareMethod.Text)

                    Axis(MyQueryPos) = Trim(Mid$(MySelectCommand, MyClausePos + MyColonPos + 1, MyAxisEndPos - MyClausePos - MyColonPos))

                    Axis(MyQueryPos) = StripLeadingTokens(Axis(MyQueryPos), vbCrLf)

                    Axis(MyQueryPos) = StripTrailingTokens(Axis(MyQueryPos), vbCrLf)

                Else

                    Axis(MyQueryPos) = Trim(Mid$(MySelectCommand, MyClausePos + 1, MyAxisEndPos - MyClausePos))

                    Axis(MyQueryPos) = StripLeadingTokens(Axis(MyQueryPos), vbCrLf)

                    Axis(MyQueryPos) = StripTrailingTokens(Axis(MyQueryPos), vbCrLf)

                End If

                Axis(MyQueryPos) = Trim(Axis(MyQueryPos))

                ' The search resumes after this closing parenthesis, and MyQueryPos ends up as the
                ' number of axes found.
                MyClausePos = MyAxisEndPos

                MyAxisTokenPos = InStr(MyClausePos + 1, MySelectCommand, "ON AXIS(", CompareMethod.Text)

                MyQueryPos = MyQueryPos + 1

            Loop

            ' Removes a separator comma and one leading line break left at the front of each
            ' slice.
            For MyClauseIdx = 0 To MyQueryPos - 1

                If Left$(Axis(MyClauseIdx), 1) = "," Then

                    Axis(MyClauseIdx) = Trim(Mid$(Axis(MyClauseIdx), 2))

                End If

                If Left$(Axis(MyClauseIdx), 2) = vbCrLf Then

                    Axis(MyClauseIdx) = Trim(Mid$(Axis(MyClauseIdx), 3))

                End If

                If Left$(Axis(MyClauseIdx), 1) = vbCr Then

                    Axis(MyClauseIdx) = Trim(Mid$(Axis(MyClauseIdx), 2))

                End If

                If Left$(Axis(MyClauseIdx), 1) = vbLf Then

                    Axis(MyClauseIdx) = Trim(Mid$(Axis(MyClauseIdx), 2))

                End If

            Next MyClauseIdx

            ' If no axis marker was found, MyQueryPos is 0 and the array is sized empty, so the
            ' loops below do nothing and SelectClause ends up empty.
            ReDim Preserve AxisResult(MyQueryPos - 1)

            '<UMI><TASK>Axis matching and sorting</TASK>

            For MyClauseIdx = 0 To MyQueryPos - 1

                ' For each axis number, scans the slices for the one whose marker carries that
                ' number, so the output follows axis order rather than text order. Example: "{b}
                ' ON AXIS(1), {a} ON AXIS(0)" puts "{a}" in slot 0. The stored text is whatever
                ' precedes "ON AXIS(", which is the bare set expression.
                For MyNextClauseIdx = 0 To MyQueryPos - 1

                    If (Len(Axis(MyNextClauseIdx)) - InStrRev(Axis(MyNextClauseIdx), "(") < 3) Then

                        ' Each slice ends with "ON AXIS(n)", so the axis number is read just
                        ' before the closing parenthesis. The digit count, one, two or three,
                        ' comes from the text after the last opening parenthesis. A non-numeric
                        ' read throws and the outer Catch ends parsing.
                        If CType(Mid$(Axis(MyNextClauseIdx), Len(Axis(MyNextClauseIdx)) - 1, 1), Integer) = MyClauseIdx Then

                            AxisResult(MyClauseIdx) = Left$(Axis(MyNextClauseIdx), InStr(1, Axis(MyNextClauseIdx), "ON AXIS(", CompareMethod.Text) - 1)

                            Exit For

                        End If

                    ElseIf (Len(Axis(MyNextClauseIdx)) - InStrRev(Axis(MyNextClauseIdx), "(") = 3) Then

                        ' Two-digit axis: the number is in the two characters before the closing
                        ' parenthesis.
                        If CType(Mid$(Axis(MyNextClauseIdx), Len(Axis(MyNextClauseIdx)) - 2, 2), Integer) = MyClauseIdx Then

                            AxisResult(MyClauseIdx) = Left$(Axis(MyNextClauseIdx), InStr(1, Axis(MyNextClauseIdx), "ON AXIS(", CompareMethod.Text) - 1)

                            Exit For

                        End If

                    ElseIf CType(Mid$(Axis(MyNextClauseIdx), Len(Axis(MyNextClauseIdx)) - 3, 3), Integer) = MyClauseIdx Then

                        ' This branch is reached only when three or more characters follow the
                        ' last "(", so three digits are read.
                        AxisResult(MyClauseIdx) = Left$(Axis(MyNextClauseIdx), InStr(1, Axis(MyNextClauseIdx), "ON AXIS(", CompareMethod.Text) - 1)

                        Exit For

                    End If

                Next MyNextClauseIdx

            Next MyClauseIdx

            MySelectCommand = ""

            For MyClauseIdx = 0 To MyQueryPos - 1

                ' Only axes 0 and 1 get their own properties; every axis, these two included, is
                ' also rejoined below.
                Select Case MyClauseIdx

                    Case Is = 0

                        MyQueryResult.Axis0Clause = OptimizeMdxCommand(AxisResult(MyClauseIdx))

                    Case Is = 1

                        MyQueryResult.Axis1Clause = OptimizeMdxCommand(AxisResult(MyClauseIdx))

                End Select

                ' Axes are joined in number order, with a comma and line break between them and
                ' none after the last.
                If MyClauseIdx < MyQueryPos - 1 Then

                    MySelectCommand = MySelectCommand & OptimizeMdxCommand(AxisResult(MyClauseIdx)) & "," & vbCrLf

                Else

                    MySelectCommand = MySelectCommand & OptimizeMdxCommand(AxisResult(MyClauseIdx))

                End If

            Next MyClauseIdx

            ' This overwrites the raw SELECT text stored earlier with the reordered axis list,
            ' which no longer contains the ON AXIS markers.
            MyQueryResult.SelectClause = MySelectCommand

        Catch eError As Exception

        End Try

    End Sub

End Class
