' Parses the WITH section of an MDX query into a QueryWithMembers collection of calculated
' members, measures, named sets, cache and cell-calculation definitions. ExtractWithMembers
' normalizes the text with OptimizeMdxCommand and tab replacement, splits it at the keywords SET,
' MEMBER, CACHE and CELL CALCULATION with SplitStringByTokens, then classifies each piece by its
' leading keyword. Each piece adds at most one QueryWithMember, which holds a type, a bracketed
' name and an expression. For cubes whose ServerType is MSOLAPServer_2000, it hands the whole job
' to ExtractWithMembers2005, which normalizes and splits the same way but finds member names by
' the position of the AS token, with CASE and quote fallbacks. Both routines reset the caller's
' collection first through the ByRef parameter; the first swallows any exception while the second
' rethrows it.
Imports GarroTix.Strings

Imports GarroTix.UI
Imports GarroTix.HTML
Imports GarroTix.Graphs
Imports GarroTix.Graphs.Styles.Large
Imports GarroTix.Graphs.Styles.Small
Imports GarroTix.Drawings
Imports GarroTix.Drawings.PDF
Imports GarroTix.Drawings.Ofx
Imports System.Windows.Forms

Imports CubeServer = GarroTix.Connectors.MSOlap80.AdomdInterop.Server

Partial Public Class CommonRoutines

#Region " MDX Commands (MDX Syntax) Option 1 "

    ''' <summary>
    ''' Fills MyWithMembers from the WITH text MyWithMdx; in this routine MyCube is read only for
    ''' its ServerType. Names are bounded by the opening quote: the text between the keyword and the
    ''' first single quote is scanned for its first '[' and last ']'. Pieces that match no branch
    ''' add nothing. An error ends the loop quietly, so the caller may receive a partially filled
    ''' collection.
    ''' </summary>
    Public Shared Sub ExtractWithMembers(ByRef MyCube As CubeServer.Cube, ByRef MyWithMembers As QueryWithMembers, ByVal MyWithMdx As String)

        ' Servers reported as MSOLAPServer_2000 are parsed by the AS-based routine below, which
        ' does its own reset of the collection, and this routine returns at once.
        If MyCube.ServerType = Server.OlapServerType.MSOLAPServer_2000 Or MyCube.ServerType = Server.OlapServerType.MSOLAPServer_2000 Then

            ExtractWithMembers2005(MyCube, MyWithMembers, MyWithMdx)

            Return

        End If

        Dim I As Integer

        Dim MyWithMemberItem As QueryWithMember

        Dim V() As String

        Dim Q() As String

        Dim MyWithMemberStr As String = ""

        Dim MyWithMemberE As String = ""

        ' MyWithMembers is ByRef, so a Nothing argument is replaced by a new collection that the
        ' caller receives. An existing collection is cleared, so earlier results never mix with
        ' this parse, even when MyWithMdx is empty and the sub exits right after.
        If MyWithMembers Is Nothing Then
            MyWithMembers = New QueryWithMembers
        Else
            MyWithMembers.Clear()
        End If

        If MyWithMdx = "" Then Exit Sub

        ' Any exception from here on is caught and discarded, so items added before the failing
        ' piece stay in the collection and nothing is reported to the caller.
        Try

            ' The text goes through OptimizeMdxCommand both before and after tabs become three
            ' spaces and the ends are trimmed, so the second pass also sees the spaces that
            ' replaced the tabs.
            MyWithMemberStr = MyWithMdx

            '
            ' Optimize
            '
            MyWithMemberStr = OptimizeMdxCommand(MyWithMemberStr)

            ' Trim/Replace
            MyWithMemberStr = Trim(Replace(MyWithMemberStr, vbTab, "   "))

            '
            ' Optimize
            '
            MyWithMemberStr = OptimizeMdxCommand(MyWithMemberStr)

            '
            ' Set Q When I Should Search With Member Section De La Query and Initialize It
            '
            Q = New String(3) {}
            ' These four keywords are the markers SplitStringByTokens cuts at. The dispatch below
            ' expects each piece to begin with one of them, tested case-insensitively at position
            ' 1, and ignores a piece that begins with none.
            Q.SetValue("SET", 0)
            Q.SetValue("MEMBER", 1)
            Q.SetValue("CACHE", 2)
            Q.SetValue("CELL CALCULATION", 3)

            '
            ' Split Between SET S, MEMBER E
            '
            V = SplitStringByTokens(MyWithMemberStr, Q)

            ' A Nothing or empty split result leaves the collection empty.
            If V IsNot Nothing AndAlso V.Length > 0 Then

                ' Each piece is stripped of '|' characters and run through OptimizeMdxCommand
                ' again before its leading keyword is tested, so the tests see the cleaned text.
                For I = V.GetLowerBound(0) To V.GetUpperBound(0)

                    '
                    ' Replace "|" With ""
                    '
                    V(I) = Replace(V(I), "|", "")

                    '
                    ' Optimize
                    '
                    V(I) = OptimizeMdxCommand(V(I))

                    '
                    ' Init Flagg
                    '
                    Dim F As Boolean = False


                    ' Pieces that are empty after cleaning are skipped.
                    If V(I).Length > 0 Then

                        ' InStr returning 1 means the piece starts with the keyword;
                        ' CompareMethod.Text ignores case, so lower-case keywords also qualify.
                        If (InStr(V(I), "MEMBER", CompareMethod.Text) = 1) Then

                            MyWithMemberE = String.Empty

                            ' Without a single quote there is nothing to bound the name, so the
                            ' piece is dropped.
                            If InStr(V(I), "'", CompareMethod.Text) > 0 Then

                                ' MyWithMemberE starts at the second character, and its length
                                ' equals the 1-based position of the first quote, so it ends one
                                ' character past that quote. For MEMBER [Measures].[X] AS 'a' the
                                ' quote is at 26, giving EMBER [Measures].[X] AS 'a. If the quote
                                ' is the last character, Substring runs past the end and throws
                                ' into the Catch.
                                MyWithMemberE = V(I).Substring(1, InStr(V(I), "'", CompareMethod.Text))

                                If MyWithMemberE <> "" Then

                                    Dim MyWithMemberTmp As String = String.Empty

                                    ' Mid starts one character before the first '[' and runs
                                    ' through the last ']', so trimming leaves the bracketed name.
                                    ' Continuing the example: '[' is at 7 and the last ']' at 20,
                                    ' so Mid(E, 6, 15) gives ' [Measures].[X]' and Trim leaves
                                    ' [Measures].[X]. With no '[' the start is -1 and Mid throws.
                                    MyWithMemberTmp = Mid(MyWithMemberE, InStr(MyWithMemberE, "[", CompareMethod.Binary) - 1, _
                                                                      InStrRev(MyWithMemberE, "]", -1, CompareMethod.Binary) + 2 - InStr(MyWithMemberE, "[", CompareMethod.Binary))

                                    ' The [Measures] test ignores case and covers the whole text
                                    ' up to just past the quote. A piece whose name contains it
                                    ' becomes a measure; any other piece becomes a plain member.
                                    If MyWithMemberE.ToUpper().Contains("[Measures]".ToUpper()) Then

                                        MyWithMemberItem = New QueryWithMember

                                        MyWithMemberItem.QueryWithType = QueryWithTypeEnum.QWT_MEASURE

                                        ' Name and UniqueName receive the same bracketed text.
                                        MyWithMemberItem.Name = MyWithMemberTmp.Trim()

                                        MyWithMemberItem.UniqueName = MyWithMemberTmp.Trim()

                                        MyWithMemberItem.Expression = V(I).Trim()

                                        ' When the trimmed piece does not end with a quote, the
                                        ' expression is cut just after its last quote. StrReverse
                                        ' makes the last quote the first, so its position p counts
                                        ' from the end, and keeping Length - p + 1 characters
                                        ' drops the p - 1 characters after it. For a piece ending
                                        ' in 'a' X, p is 3 and the last two characters go.
                                        If InStr(StrReverse(V(I).Trim()), "'", CompareMethod.Text) <> 1 Then

                                            MyWithMemberItem.Expression = Mid(V(I), 1, V(I).Length - InStr(StrReverse(V(I).Trim()), "'", CompareMethod.Text) + 1)

                                        End If

                                        MyWithMembers.Add(MyWithMemberItem, True)

                                    Else

                                        ' Built the same way as the measure item; only the
                                        ' QWT_MEMBER type differs.
                                        MyWithMemberItem = New QueryWithMember

                                        MyWithMemberItem.QueryWithType = QueryWithTypeEnum.QWT_MEMBER

                                        MyWithMemberItem.Name = MyWithMemberTmp.Trim()

                                        MyWithMemberItem.UniqueName = MyWithMemberTmp.Trim()

                                        MyWithMemberItem.Expression = V(I).Trim()

                                        If InStr(StrReverse(V(I).Trim()), "'", CompareMethod.Text) <> 1 Then

                                            MyWithMemberItem.Expression = Mid(V(I), 1, V(I).Length - InStr(StrReverse(V(I).Trim()), "'", CompareMethod.Text) + 1)

                                        End If

                                        MyWithMembers.Add(MyWithMemberItem, True)

                                    End If

                                End If

                            End If

                        ElseIf (InStr(V(I), "SET", CompareMethod.Text) = 1) Then

                            ' SET pieces use the same quote-bounded name and trailing cut as
                            ' MEMBER pieces, but they are always typed QWT_SET, with no [Measures]
                            ' test.
                            MyWithMemberE = String.Empty

                            If InStr(V(I), "'", CompareMethod.Text) > 0 Then

                                MyWithMemberE = V(I).Substring(1, InStr(V(I), "'", CompareMethod.Text))

                                If MyWithMemberE <> "" Then

                                    Dim MyWithMemberTmp As String = String.Empty

                                    MyWithMemberTmp = Mid(MyWithMemberE, InStr(MyWithMemberE, "[", CompareMethod.Binary) - 1, _
                                                                      InStrRev(MyWithMemberE, "]", -1, CompareMethod.Binary) + 2 - InStr(MyWithMemberE, "[", CompareMethod.Binary))

                                    MyWithMemberItem = New QueryWithMember

                                    MyWithMemberItem.QueryWithType = QueryWithTypeEnum.QWT_SET

                                    MyWithMemberItem.Name = MyWithMemberTmp.Trim()

                                    MyWithMemberItem.UniqueName = MyWithMemberTmp.Trim()

                                    MyWithMemberItem.Expression = V(I).Trim()

                                    If InStr(StrReverse(V(I).Trim()), "'", CompareMethod.Text) <> 1 Then

                                        MyWithMemberItem.Expression = Mid(V(I), 1, V(I).Length - InStr(StrReverse(V(I).Trim()), "'", CompareMethod.Text) + 1)

                                    End If

                                    MyWithMembers.Add(MyWithMemberItem, True)

                                End If

                            End If

                        ElseIf (InStr(V(I), "CACHE", CompareMethod.Text) = 1) Then

                            ' CACHE pieces carry no name of their own, so a GUID string from
                            ' GuidHelper serves as both Name and UniqueName. The expression is
                            ' kept as cleaned, without Trim or quote cutting.
                            MyWithMemberItem = New QueryWithMember

                            MyWithMemberItem.QueryWithType = QueryWithTypeEnum.QWT_CACHE

                            MyWithMemberItem.Name = GuidHelper.GetGUID(False, True)

                            MyWithMemberItem.UniqueName = MyWithMemberItem.Name

                            MyWithMemberItem.Expression = V(I)

                            MyWithMembers.Add(MyWithMemberItem, True)

                        ElseIf (InStr(V(I), "CELL CALCULATION", CompareMethod.Text) = 1) Then

                            ' Built exactly like the CACHE item apart from the
                            ' QWT_CELL_CALCULATION type.
                            MyWithMemberItem = New QueryWithMember

                            MyWithMemberItem.QueryWithType = QueryWithTypeEnum.QWT_CELL_CALCULATION

                            MyWithMemberItem.Name = GuidHelper.GetGUID(False, True)

                            MyWithMemberItem.UniqueName = MyWithMemberItem.Name

                            MyWithMemberItem.Expression = V(I)

                            MyWithMembers.Add(MyWithMemberItem, True)

                        End If

                    End If

                Next ' For I = V.GetLowerBound(0) To V.GetUpperBound(0)

            End If ' If V IsNot Nothing AndAlso V.Length > 0 Then

        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Handles servers reported as MSOLAPServer_2000. It resets the collection and normalizes and
    ''' splits the text like ExtractWithMembers, but for MEMBER pieces it takes the name from the
    ''' characters between the keyword and the AS token. MyCube is not read here. Any exception is
    ''' rethrown to the caller, and items added before the failure remain in the collection.
    ''' </summary>
    Public Shared Sub ExtractWithMembers2005(ByRef MyCube As CubeServer.Cube, ByRef MyWithMembers As QueryWithMembers, ByVal MyWithMdx As String)

        Dim I As Integer

        Dim MyWithMemberItem As QueryWithMember

        Dim V() As String

        Dim WithKeywords() As String

        Dim MyWithMemberStr As String = ""

        Dim MyWithMemberE As String = ""

        Dim AS_Start As Integer

        Dim MyWithMemberCase As String

        ' Same reset rule as in ExtractWithMembers: a Nothing argument is replaced and an existing
        ' collection is cleared, both before the empty-text exit.
        If MyWithMembers Is Nothing Then
            MyWithMembers = New QueryWithMembers
        Else
            MyWithMembers.Clear()
        End If

        If MyWithMdx = "" Then Exit Sub

        Try

            ' Normalized exactly as in ExtractWithMembers: optimize, replace tabs and trim,
            ' optimize again.
            MyWithMemberStr = MyWithMdx

            '
            ' Optimize
            '
            MyWithMemberStr = OptimizeMdxCommand(MyWithMemberStr)

            ' Trim/Replace
            MyWithMemberStr = Trim(Replace(MyWithMemberStr, vbTab, "   "))

            '
            ' Optimize
            '
            MyWithMemberStr = OptimizeMdxCommand(MyWithMemberStr)

            '
            ' Set WithKeywords When I Should Search With Member Section De La Query and Initialize It
            '
            WithKeywords = New String(3) {}
            WithKeywords.SetValue("SET", 0)
            WithKeywords.SetValue("MEMBER", 1)
            WithKeywords.SetValue("CACHE", 2)
            WithKeywords.SetValue("CELL CALCULATION", 3)

            '
            ' Split Between MyWithMemberS, WithKeywords
            '
            V = SplitStringByTokens(MyWithMemberStr, WithKeywords)

            ' A Nothing split result or an empty array leaves the collection empty.
            If V IsNot Nothing Then

                If V.Length > 0 Then

                    ' Each piece is cleaned of '|' and re-optimized before its keyword test, as in
                    ' ExtractWithMembers.
                    For I = V.GetLowerBound(0) To V.GetUpperBound(0)

                        '
                        ' Replace "|" With ""
                        '
                        V(I) = Replace(V(I), "|", "")

                        '
                        ' Optimize
                        '
                        V(I) = OptimizeMdxCommand(V(I))

                        '
                        ' Init Flagg
                        '
                        Dim F As Boolean = False


                        If V(I).Length > 0 Then

                            If (InStr(V(I), "MEMBER", CompareMethod.Text) = 1) Then

                                MyWithMemberE = String.Empty

                                ' FindMDXTokenPosition supplies where the AS token starts; the
                                ' arithmetic below treats that value as a 1-based position.
                                AS_Start = FindMDXTokenPosition(V(I), "AS", 0L, True, False)

                                ' BoolAS is always True, so each ElseIf below compares its own
                                ' condition with True and acts as a plain test. The tests run in
                                ' order: AS position, then CASE, then a quote. A MEMBER piece
                                ' meeting none of them adds nothing.
                                Dim BoolAS As Boolean
                                BoolAS = True

                                ' A position above 8 leaves room for MEMBER, a space and at least
                                ' one name character before AS, so AS_Start - 8 below is at least
                                ' 1.
                                If BoolAS = (AS_Start > 8) Then

                                    ' MyWithMemberE keeps the text before the space that precedes
                                    ' AS. For MEMBER [X] AS ..., AS starts at 12, and the first 10
                                    ' characters, MEMBER [X], are kept.
                                    MyWithMemberE = V(I).Substring(0, AS_Start - 2)

                                    If MyWithMemberE <> "" Then

                                        Dim MyWithMemberTmp As String = String.Empty

                                        ' The name is the text after MEMBER up to the space before
                                        ' AS: with AS at 12, Substring(6, 4) is ' [X]' and Trim
                                        ' leaves [X]. Every bracketed part, and any text between
                                        ' them, stays in the name.
                                        MyWithMemberTmp = V(I).Substring("MEMBER".Length, AS_Start - (("MEMBER".Length) + 2))


                                        If MyWithMemberE.ToUpper().Contains("[Measures]".ToUpper()) Then

                                            MyWithMemberItem = New QueryWithMember

                                            MyWithMemberItem.QueryWithType = QueryWithTypeEnum.QWT_MEASURE

                                            MyWithMemberItem.Name = MyWithMemberTmp.Trim()

                                            MyWithMemberItem.UniqueName = MyWithMemberTmp.Trim()

                                            ' In the AS case, the expression is the whole trimmed
                                            ' piece, with no quote cutting.
                                            MyWithMemberItem.Expression = V(I).Trim()

                                            MyWithMembers.Add(MyWithMemberItem, True)

                                        Else

                                            MyWithMemberItem = New QueryWithMember

                                            MyWithMemberItem.QueryWithType = QueryWithTypeEnum.QWT_MEMBER

                                            MyWithMemberItem.Name = MyWithMemberTmp.Trim()

                                            MyWithMemberItem.UniqueName = MyWithMemberTmp.Trim()

                                            MyWithMemberItem.Expression = V(I).Trim()
                                            MyWithMembers.Add(MyWithMemberItem, True)

                                        End If

                                    End If

                                ElseIf BoolAS = (InStr(V(I).ToUpper(), "CASE", CompareMethod.Text) > 0) Then

                                    ' Reached when AS was not found past position 8 but the piece
                                    ' contains CASE. MyWithMemberCase is an upper-cased copy, so
                                    ' the name found from it is upper case, while the expression
                                    ' still comes from the original V(I).
                                    MyWithMemberCase = V(I).ToUpper()

                                    ' Same shape as the quote rule: from the second character to
                                    ' one past where CASE begins. The bracketed span is then cut
                                    ' from that text.
                                    MyWithMemberE = MyWithMemberCase.Substring(1, InStr(MyWithMemberCase, "CASE", CompareMethod.Text))

                                    If MyWithMemberE <> "" Then

                                        Dim MyWithMemberTmp As String = String.Empty

                                        MyWithMemberTmp = Mid(MyWithMemberE, InStr(MyWithMemberE, "[", CompareMethod.Binary) - 1, _
                                                           InStrRev(MyWithMemberE, "]", -1, CompareMethod.Binary) + 2 - _
                                                           InStr(MyWithMemberE, "[", CompareMethod.Binary))

                                        If MyWithMemberE.ToUpper().Contains("[Measures]".ToUpper()) Then

                                            MyWithMemberItem = New QueryWithMember

                                            MyWithMemberItem.QueryWithType = QueryWithTypeEnum.QWT_MEASURE

                                            MyWithMemberItem.Name = MyWithMemberTmp.Trim()

                                            MyWithMemberItem.UniqueName = MyWithMemberTmp.Trim()

                                            MyWithMemberItem.Expression = V(I).Trim()

                                            ' The expression is cut after its last END. StrReverse
                                            ' turns END into DNE, whose first position p counts
                                            ' from the end and marks the D, so Length - p + 1
                                            ' keeps everything through END. For text ending END X,
                                            ' p is 3 and two characters are dropped. Text already
                                            ' ending in END is kept whole, and with no END p is 0,
                                            ' so Mid returns the whole string.
                                            If InStr(StrReverse(MyWithMemberCase.Trim()), StrReverse("END"), CompareMethod.Text) <> 1 Then

                                                MyWithMemberItem.Expression = Mid(V(I), 1, V(I).Length - InStr(StrReverse(MyWithMemberCase.Trim()), StrReverse("END"), CompareMethod.Text) + 1)

                                            ElseIf InStr(StrReverse(MyWithMemberCase.Trim()), StrReverse("END"), CompareMethod.Text) = 1 Then

                                                MyWithMemberItem.Expression = Mid(V(I), 1, V(I).Length)

                                            Else

                                                If InStr(StrReverse(V(I).Trim()), "'", CompareMethod.Text) <> 1 Then

                                                    MyWithMemberItem.Expression = Mid(V(I), 1, V(I).Length - InStr(StrReverse(V(I).Trim()), "'", CompareMethod.Text) + 1)

                                                End If

                                            End If

                                            MyWithMembers.Add(MyWithMemberItem, True)

                                        Else

                                            ' Same construction as the CASE measure item above,
                                            ' typed QWT_MEMBER.
                                            MyWithMemberItem = New QueryWithMember

                                            MyWithMemberItem.QueryWithType = QueryWithTypeEnum.QWT_MEMBER

                                            MyWithMemberItem.Name = MyWithMemberTmp.Trim()

                                            MyWithMemberItem.UniqueName = MyWithMemberTmp.Trim()

                                            MyWithMemberItem.Expression = V(I).Trim()

                                            If InStr(StrReverse(MyWithMemberCase.Trim()), StrReverse("END"), CompareMethod.Text) <> 1 Then

                                                MyWithMemberItem.Expression = Mid(V(I), 1, V(I).Length - InStr(StrReverse(MyWithMemberCase.Trim()), StrReverse("END"), CompareMethod.Text) + 1)

                                            ElseIf InStr(StrReverse(MyWithMemberCase.Trim()), StrReverse("END"), CompareMethod.Text) = 1 Then

                                                MyWithMemberItem.Expression = Mid(V(I), 1, V(I).Length)

                                            Else

                                                If InStr(StrReverse(V(I).Trim()), "'", CompareMethod.Text) <> 1 Then
                                                    MyWithMemberItem.Expression = Mid(V(I), 1, V(I).Length - InStr(StrReverse(V(I).Trim()), "'", CompareMethod.Text) + 1)
                                                End If

                                            End If

                                            MyWithMembers.Add(MyWithMemberItem, True)

                                        End If

                                    End If

                                ElseIf BoolAS = (InStr(V(I), "'", CompareMethod.Text) > 0) Then

                                    ' Last fallback for MEMBER pieces, tried when neither AS past
                                    ' position 8 nor CASE applied. The name and expression are
                                    ' found from the first and last quote exactly as in
                                    ' ExtractWithMembers.
                                    MyWithMemberE = V(I).Substring(1, InStr(V(I), "'", CompareMethod.Text))

                                    If MyWithMemberE <> "" Then

                                        Dim MyWithMemberTmp As String = String.Empty

                                        MyWithMemberTmp = Mid(MyWithMemberE, InStr(MyWithMemberE, "[", CompareMethod.Binary) - 1, _
                                                           InStrRev(MyWithMemberE, "]", -1, CompareMethod.Binary) + 2 - _
                                                           InStr(MyWithMemberE, "[", CompareMethod.Binary))

                                        If MyWithMemberE.ToUpper().Contains("[Measures]".ToUpper()) Then

                                            MyWithMemberItem = New QueryWithMember

                                            MyWithMemberItem.QueryWithType = QueryWithTypeEnum.QWT_MEASURE

                                            MyWithMemberItem.Name = MyWithMemberTmp.Trim()

                                            MyWithMemberItem.UniqueName = MyWithMemberTmp.Trim()

                                            MyWithMemberItem.Expression = V(I).Trim()

                                            If InStr(StrReverse(V(I).Trim()), "'", CompareMethod.Text) <> 1 Then

                                                MyWithMemberItem.Expression = Mid(V(I), 1, V(I).Length - InStr(StrReverse(V(I).Trim()), "'", CompareMethod.Text) + 1)

                                            End If

                                            MyWithMembers.Add(MyWithMemberItem, True)

                                        Else

                                            MyWithMemberItem = New QueryWithMember

                                            MyWithMemberItem.QueryWithType = QueryWithTypeEnum.QWT_MEMBER

                                            MyWithMemberItem.Name = MyWithMemberTmp.Trim()

                                            MyWithMemberItem.UniqueName = MyWithMemberTmp.Trim()

                                            MyWithMemberItem.Expression = V(I).Trim()

                                            If InStr(StrReverse(V(I).Trim()), "'", CompareMethod.Text) <> 1 Then

                                                MyWithMemberItem.Expression = Mid(V(I), 1, V(I).Length - InStr(StrReverse(V(I).Trim()), "'", CompareMethod.Text) + 1)

                                            End If

                                            MyWithMembers.Add(MyWithMemberItem, True)

                                        End If

                                    End If

                                End If

                            ElseIf (InStr(V(I), "SET", CompareMethod.Text) = 1) Then

                                ' SET pieces containing a '[' take their name from the brackets;
                                ' the others fall back to the quote rule.
                                MyWithMemberE = String.Empty

                                Dim OutEs As Boolean
                                OutEs = True

                                ' MyWithMemberE runs from the second character to one past the
                                ' first ']', so only the first bracketed part becomes the name.
                                ' For SET [S] AS ..., ']' is at 7 and E is 'ET [S] ', so Mid(E, 3,
                                ' 4) gives ' [S]' and Trim leaves [S]. For SET [A].[B] the name is
                                ' [A].
                                If OutEs = (InStr(V(I), "[", CompareMethod.Text) > 0) Then

                                    'For Exemple as Time (~MES)

                                    MyWithMemberE = V(I).Substring(1, InStr(V(I), "]", CompareMethod.Text))

                                    If MyWithMemberE <> "" Then

                                        Dim MyWithMemberTmp As String = ""

                                        MyWithMemberTmp = Mid( _
                                            MyWithMemberE, InStr(MyWithMemberE, "[", CompareMethod.Binary) - 1, _
                                            InStrRev(MyWithMemberE, "]", -1, CompareMethod.Binary) + 2 - InStr(MyWithMemberE, "[", CompareMethod.Binary))


                                        MyWithMemberItem = New QueryWithMember

                                        MyWithMemberItem.QueryWithType = QueryWithTypeEnum.QWT_SET

                                        MyWithMemberItem.Name = MyWithMemberTmp.Trim()

                                        MyWithMemberItem.UniqueName = MyWithMemberTmp.Trim()

                                        ' Bracketed SET items keep the whole trimmed piece as
                                        ' their expression.
                                        MyWithMemberItem.Expression = V(I).Trim()

                                        MyWithMembers.Add(MyWithMemberItem, True)

                                    End If

                                ElseIf OutEs = (InStr(V(I), "'", CompareMethod.Text) > 0) Then

                                    MyWithMemberE = V(I).Substring(1, InStr(V(I), "'", CompareMethod.Text))


                                    If MyWithMemberE <> "" Then

                                        Dim MyWithMemberTmp As String = String.Empty

                                        MyWithMemberTmp = Mid(MyWithMemberE, InStr(MyWithMemberE, "[", CompareMethod.Binary) - 1, _
                                                                          InStrRev(MyWithMemberE, "]", -1, CompareMethod.Binary) + 2 - _
                                                                          InStr(MyWithMemberE, "[", CompareMethod.Binary))

                                        MyWithMemberItem = New QueryWithMember

                                        MyWithMemberItem.QueryWithType = QueryWithTypeEnum.QWT_SET

                                        MyWithMemberItem.Name = MyWithMemberTmp.Trim()

                                        MyWithMemberItem.UniqueName = MyWithMemberTmp.Trim()

                                        MyWithMemberItem.Expression = V(I).Trim()

                                        If InStr(StrReverse(V(I).Trim()), "'", CompareMethod.Text) <> 1 Then

                                            MyWithMemberItem.Expression = Mid(V(I), 1, V(I).Length - InStr(StrReverse(V(I).Trim()), "'", CompareMethod.Text) + 1)

                                        End If

                                        MyWithMembers.Add(MyWithMemberItem, True)

                                    End If

                                End If


                            ElseIf (InStr(V(I), "CACHE", CompareMethod.Text) = 1) Then

                                ' CACHE items get a GUID name and the cleaned, untrimmed piece as
                                ' expression, as in ExtractWithMembers.
                                MyWithMemberItem = New QueryWithMember

                                MyWithMemberItem.QueryWithType = QueryWithTypeEnum.QWT_CACHE

                                MyWithMemberItem.Name = GuidHelper.GetGUID(False, True)

                                MyWithMemberItem.UniqueName = MyWithMemberItem.Name

                                MyWithMemberItem.Expression = V(I)

                                MyWithMembers.Add(MyWithMemberItem, True)


                            ElseIf (InStr(V(I), "CELL CALCULATION", CompareMethod.Text) = 1) Then

                                ' Same as the CACHE item apart from the QWT_CELL_CALCULATION type.
                                MyWithMemberItem = New QueryWithMember

                                MyWithMemberItem.QueryWithType = QueryWithTypeEnum.QWT_CELL_CALCULATION

                                MyWithMemberItem.Name = GuidHelper.GetGUID(False, True)

                                MyWithMemberItem.UniqueName = MyWithMemberItem.Name

                                MyWithMemberItem.Expression = V(I)

                                MyWithMembers.Add(MyWithMemberItem, True)

                            End If

                        End If

                    Next ' For I = V.GetLowerBound(0) To V.GetUpperBound(0)

                End If ' If V.Length > 0 Then

            End If ' If V IsNot Nothing Then

        Catch ex As Exception
            ' Throw without an argument rethrows the caught exception with its original stack
            ' trace, so parse errors reach this routine's caller, whereas ExtractWithMembers
            ' discards them.
            Throw
        End Try

    End Sub

#End Region

End Class
