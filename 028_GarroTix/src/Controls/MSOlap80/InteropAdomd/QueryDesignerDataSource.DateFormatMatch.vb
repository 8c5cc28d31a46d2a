' Guesses which digit group of a date-like member caption holds a given date part, and writes that
' part's letter into a "?" placeholder pattern. MoguciFormat reads one member's caption once and
' returns three strings joined by "||||": a display pattern with quoted literals and ?/yyyy runs,
' the caption's raw digit groups split by "|", and a group-index mask. PogodiFormat calls
' MoguciFormat on neighbouring members that it reaches through Cube, either at an offset along the
' level or at the first and last siblings. It compares their digit cells, position by position,
' with the candidate cells it is given, then fills the placeholders in the incoming pattern.
' TipVremenskeRazine stands apart and maps a level-type value to a label. Nothing is kept between
' calls: every intermediate value lives in locals.
Imports GarroTix.Controls.MSOlap80.AdomdControlBase

Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solution
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Parser
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Dialogs
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.DimensionSource
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContextSource


Imports GarroTix.Connectors.MSOlap80.AdomdControlBase


Namespace Controls.MSOlap80.InteropAdomd
    Partial Public Class QueryDesignerDataSource
        Inherits BaseToolBarListView

#Region " Methods "
        ''' <summary>
        ''' Returns PArray(0) with its "?" placeholders filled for the date part in JaSamDatePart.
        ''' For "W", and for any value other than "W" or "d", the replacement runs over the whole
        ''' pattern. For "d" only the matching "|" segment is filled, and every other "?" becomes
        ''' "M". PArray must hold at least three elements. Candidates in PArray(1) are tested in
        ''' order, and the first that resolves ends the search. If none resolves, PArray(0) is
        ''' returned unchanged.
        ''' </summary>
        Public Function PogodiFormat(ByVal jura As Server.Member, ByVal PArray As String(), ByVal JaSamDatePart As String) As String
            Dim KnowledgeBase, FormatZapis(), FormatCells(), MoguciFormati() As String
            Dim StaryFormat As String
            Dim DatePartType() As String

            'sta ako napravi mulo formata
            KnowledgeBase = PArray(0)
            ' StaryFormat is only a scratch variable: it holds PArray(1) first and then PArray(2)
            ' before each is split.
            StaryFormat = PArray(1)
            ' MoguciFormati has one candidate per "|" segment. Its index I_Format also indexes the
            ' neighbour's digit cells and, in the "d" branch, the segments of KnowledgeBase, so
            ' all three must line up.
            MoguciFormati = Split(StaryFormat, "|")
            StaryFormat = PArray(2)
            DatePartType = Split(StaryFormat, "|")
            'Ovo nam je tip (year, month, quarter, date)
            FormatZapis = Split(KnowledgeBase, "|")

            ' These scratch numbers are shared by every branch and are not reset per candidate.
            ' When a conversion in a Try below fails, the value left over from the previous
            ' candidate is used, or 0 on the first.
            Dim I_Format_Day As Integer
            I_Format_Day = 0
            Dim I_Day_Distance, I_Year_Sign, I_Day_Sign, I_Day_7 As Integer
            I_Day_Distance = 0
            I_Day_7 = 0
            I_Year_Sign = 0
            I_Day_Sign = 0

            'Sva 4 rastojanja
            Dim SubmitStringFormat As String
            ' This holds the "||||"-separated result of MoguciFormat; element 1 is the neighbour's
            ' raw digit groups.
            Dim Chunked_SubmitStringFormat() As String

            ' In this branch, a two-character candidate is checked by probing one neighbour at a
            ' distance computed from its value. A one-character candidate is accepted at once.
            If JaSamDatePart = "W" Then
                For I_Format As Integer = 0 To MoguciFormati.Length - 1

                    'ovdj je napravlje formatu mulo i radlo
                    'moramo pitat dal radi il smo ju promasli
                    If MoguciFormati(I_Format).Length = 2 Then
                        Try
                            ' This is an implicit string-to-Integer conversion. A non-numeric cell
                            ' throws, the exception is swallowed, and I_Format_Day keeps its
                            ' earlier value.
                            I_Format_Day = MoguciFormati(I_Format).ToString
                        Catch ex As Exception

                        End Try
                        ' Worked examples: a value of 10 gives I_Day_Distance 45 and I_Day_7 2. A
                        ' value of 40 gives 15 and 32.
                        I_Day_Distance = 54 - I_Format_Day + 1
                        I_Day_7 = I_Format_Day - 9 + 1
                        ' The forward offset is always I_Day_7 and the backward offset is always
                        ' I_Day_Distance, and the shorter one is probed first. For 10 the first
                        ' probe is +2 with fallback -45; for 40 it is -15 with fallback +32.
                        If I_Day_Distance > I_Day_7 Then
                            I_Year_Sign = I_Day_7
                            I_Day_Sign = I_Day_Distance
                        Else
                            I_Year_Sign = I_Day_Distance * -1
                            I_Day_Sign = I_Day_7 * -1
                        End If


                        ' The level must have more members than the value plus one; for example,
                        ' 40 needs at least 42 members. Otherwise this candidate is skipped and
                        ' the loop moves to the next.
                        If jura.Level.MemberCount > I_Format_Day + 1 Then  'sjecaju se na negdje kao jura zovu na MoguciFormat
                            Dim knowledge_Jura_plus As Server.Member = Nothing
                            ' The first probe uses the shorter offset, signed as chosen above. A
                            ' Nothing result sends the search to the opposite direction below.
                            knowledge_Jura_plus = Cube.FromUniqueNameMemberOnDistance(jura.UniqueName, I_Year_Sign)


                            If knowledge_Jura_plus IsNot Nothing Then 'Znali smo format od jure
                                SubmitStringFormat = MoguciFormat(knowledge_Jura_plus)
                                Chunked_SubmitStringFormat = Split(SubmitStringFormat, "||||")
                                ' Cells between digit groups are empty strings, because
                                ' MoguciFormat writes "|" on both sides of each literal run. For
                                ' example, "12/05/2020" yields "12", "", "05", "", "2020".
                                ' FormatCells must have at least I_Format+1 entries.
                                FormatCells = Split(Chunked_SubmitStringFormat(1), "|")


                                'Sad bi trebali gledat dal je mulo ili radlo
                                If FormatCells(I_Format).Length = 2 Then 'Dakle radilo je pa cemo ubacit


                                    ' Every "?" in the whole pattern becomes the letter, so "??"
                                    ' turns into "WW".
                                    KnowledgeBase = Replace(KnowledgeBase, "?", JaSamDatePart)


                                    'uspjesno ubacen jedan podatak


                                ElseIf FormatCells(I_Format).Length = 1 Then

                                    ' Each "??" pair collapses to one letter, for example "??"
                                    ' into "W", while a lone "?" stays.
                                    KnowledgeBase = Replace(KnowledgeBase, "??", JaSamDatePart)

                                    'uspjesno ubacen jedan podatak


                                Else
                                End If

                                ' Any neighbour that is found ends the search, even when its cell
                                ' length matched neither case and nothing was replaced.
                                Exit For

                            Else


                                ' The fallback negates I_Day_Sign, so it probes the other
                                ' direction with the longer offset. If this also returns Nothing,
                                ' there is no Exit For and the next candidate is tried.
                                Dim knowledge_Jura_minus As Server.Member = Cube.FromUniqueNameMemberOnDistance(jura.UniqueName, I_Day_Sign * -1)
                                If knowledge_Jura_minus IsNot Nothing Then  'Nismo znali frormat dakle ne radi pa ovaj 
                                    SubmitStringFormat = MoguciFormat(knowledge_Jura_minus)
                                    Chunked_SubmitStringFormat = Split(SubmitStringFormat, "||||")
                                    FormatCells = Split(Chunked_SubmitStringFormat(1), "|")


                                    'Sad bi trebali gledat dal je mulo ili radlo
                                    If FormatCells(I_Format).Length = 2 Then 'Dakle radilo je pa cemo ubacit

                                        KnowledgeBase = Replace(KnowledgeBase, "?", JaSamDatePart)

                                        'uspjesno ubacen jedan podatak

                                    ElseIf FormatCells(I_Format).Length = 1 Then

                                        KnowledgeBase = Replace(KnowledgeBase, "??", JaSamDatePart)

                                        'uspjesno ubacen jedan podatak
                                    Else
                                    End If

                                    ' This ends the search in the same way as the forward probe
                                    ' once the backward neighbour exists.
                                    Exit For

                                End If

                            End If

                        End If

                        '3.Ako je format od jednog slovo 1. dan i 2. month  OR  1 month i 2. day (Tako cemo popraviti formatu,
                        '  ako je potrebno)
                    ElseIf MoguciFormati(I_Format).Length = 1 Then
                        ' A single-character candidate needs no neighbour check: every "?" is
                        ' replaced and the search stops.
                        KnowledgeBase = Replace(KnowledgeBase, "?", JaSamDatePart)
                        Exit For

                        '4. ako se u nasem Format-u pojavljuje vise od dva slova zanemarujemo takav Format, nemoze to bit Format koji je alata zamislio
                    ElseIf MoguciFormati(I_Format).Length < 1 Then 'da bi se izbjeglo padanje u prazno

                    ElseIf MoguciFormati(I_Format).Length > 2 Then 'NEMA TIH SLUCAJEVA ( DO SADA NIJE BILO )

                    End If
                Next

            ElseIf JaSamDatePart = "d" Then

                Dim jura_first As Server.Member
                Dim jura_last As Server.Member

                ' The "d" branch compares against the edges of jura's sibling group instead of an
                ' offset member.
                jura_first = Cube.FromUniqueNameFirstSibling(jura.UniqueName)
                jura_last = Cube.FromUniqueNameLastSibling(jura.UniqueName)
                ' TrueChildCount of the parent decides below whether stepping inward from the
                ' edges is possible.
                Dim CC As Integer = jura.MyParent.TrueChildCount

                'JAKO VAZNO DA JE UNIQUE NAME CAPITAL ROOT DA NE RADE PROBU 1

                If jura_first.UniqueName = jura.UniqueName Then
                    If CC > 2 Then
                        jura_first = Cube.FromUniqueNameNextMember(jura_first.UniqueName)
                    End If
                End If

                ' This mirrors the step above for the last sibling, moving one member back.
                If jura_last.UniqueName = jura.UniqueName Then
                    If CC > 2 Then
                        jura_last = Cube.FromUniqueNamePreviousMember(jura_last.UniqueName)
                    End If
                End If

                Dim MaxFormat As String() = Nothing
                Dim MinFormat As String() = Nothing
                Dim Dayst_format As String()

                Dayst_format = Nothing

                ' Only the middle "||||" chunk is kept: MaxFormat holds the first-side member's
                ' digit cells and MinFormat the last-side member's. Either stays Nothing when its
                ' member is Nothing.
                If jura_first IsNot Nothing Then
                    Dayst_format = Split(MoguciFormat(jura_first), "||||")
                    MaxFormat = Split(Dayst_format(1), "|")
                    Dayst_format = Nothing
                End If

                If jura_last IsNot Nothing Then
                    Dayst_format = Split(MoguciFormat(jura_last), "||||")
                    MinFormat = Split(Dayst_format(1), "|")
                End If

                For I_Format As Integer = 0 To MoguciFormati.Length - 1

                    'ovdj je napravlje formatu mulo i radlo
                    'moramo pitat dal radi il smo ju promasli
                    If MoguciFormati(I_Format).Length = 2 Then
                        Try
                            I_Format_Day = MoguciFormati(I_Format).ToString
                            ' These conversions share one Try. If MaxFormat is Nothing or too
                            ' short, the exception skips the remaining assignments, and the values
                            ' from the previous iteration are used.
                            I_Day_Distance = MaxFormat(I_Format).ToString
                            I_Day_7 = MinFormat(I_Format).ToString
                        Catch ex As Exception

                        End Try

                        ' A candidate equal to the first-side or last-side member's cell at the
                        ' same position is passed over, and the loop moves to the next candidate.
                        If I_Format_Day = I_Day_Distance OrElse I_Format_Day = I_Day_7 Then

                        Else
                            ' A two-character value below 10, such as "05", is marked at once
                            ' without probing any neighbour.
                            If (I_Format_Day < 10) Then

                                Dim StringJesuSplit() As String
                                ' KnowledgeBase is split into the same "|" segments so that only
                                ' segment I_Format gets the letter; it needs at least I_Format+1
                                ' segments.
                                StringJesuSplit = Split(KnowledgeBase, "|")


                                StringJesuSplit(I_Format) = Replace(StringJesuSplit(I_Format), "?", JaSamDatePart)

                                KnowledgeBase = ""

                                ' This rebuilds the string with "|" only between segments, the
                                ' same as String.Join.
                                For I_Execution = 0 To StringJesuSplit.Length - 1
                                    KnowledgeBase = KnowledgeBase & StringJesuSplit(I_Execution)
                                    If I_Execution <> StringJesuSplit.Length - 1 Then
                                        KnowledgeBase = KnowledgeBase & "|"
                                    End If
                                Next

                                ' Every remaining placeholder becomes "M". For example,
                                ' "??|??|yyyy" with I_Format 0 and "d" gives "dd|MM|yyyy".
                                KnowledgeBase = Replace(KnowledgeBase, "?", "M")

                                Exit For
                            End If
                            ' The distances use 33 - value and value - 7. For 15 they are 18 and
                            ' 8, so the probe goes +8 with fallback -18; for 25 they are 8 and 18,
                            ' so the probe goes -8 with fallback +18.
                            I_Day_Distance = 31 - I_Format_Day + 2
                            I_Day_7 = I_Format_Day - 9 + 2
                            If I_Day_Distance > I_Day_7 Then
                                I_Year_Sign = I_Day_7
                                I_Day_Sign = I_Day_Distance
                            Else
                                I_Year_Sign = I_Day_Distance * -1
                                I_Day_Sign = I_Day_7 * -1
                            End If


                            ' This is the same member-count guard as in the "W" branch. When it
                            ' fails, the candidate is skipped.
                            If jura.Level.MemberCount > I_Format_Day + 1 Then  'sjecaju se na negdje kao jura zovu na MoguciFormat
                                Dim knowledge_Jura_plus As Server.Member = Nothing
                                knowledge_Jura_plus = Cube.FromUniqueNameMemberOnDistance(jura.UniqueName, I_Year_Sign)
                                If knowledge_Jura_plus IsNot Nothing Then 'Znali smo format od jure
                                    SubmitStringFormat = MoguciFormat(knowledge_Jura_plus)
                                    Chunked_SubmitStringFormat = Split(SubmitStringFormat, "||||")
                                    FormatCells = Split(Chunked_SubmitStringFormat(1), "|")

                                    'Sad bi trebali gledat dal je mulo ili radlo
                                    If FormatCells(I_Format).Length = 2 Then 'Dakle radilo je pa cemo ubacit

                                        Dim StringJesuSplit() As String
                                        StringJesuSplit = Split(KnowledgeBase, "|")


                                        ' A two-character neighbour cell turns each "?" of this
                                        ' segment into the letter, for example "??" into "dd".
                                        StringJesuSplit(I_Format) = Replace(StringJesuSplit(I_Format), "?", JaSamDatePart)

                                        KnowledgeBase = ""

                                        For I_Execution = 0 To StringJesuSplit.Length - 1
                                            KnowledgeBase = KnowledgeBase & StringJesuSplit(I_Execution)
                                            If I_Execution <> StringJesuSplit.Length - 1 Then
                                                KnowledgeBase = KnowledgeBase & "|"
                                            End If
                                        Next

                                        KnowledgeBase = Replace(KnowledgeBase, "?", "M")

                                        Exit For

                                        'uspjesno ubacen jedan podatak


                                    ElseIf FormatCells(I_Format).Length = 1 Then

                                        Dim StringJesuSplit() As String
                                        StringJesuSplit = Split(KnowledgeBase, "|")


                                        ' A one-character neighbour cell collapses each "??" of
                                        ' this segment to one letter, for example "??" into "d".
                                        StringJesuSplit(I_Format) = Replace(StringJesuSplit(I_Format), "??", JaSamDatePart)

                                        KnowledgeBase = ""

                                        For I_Execution = 0 To StringJesuSplit.Length - 1
                                            KnowledgeBase = KnowledgeBase & StringJesuSplit(I_Execution)
                                            If I_Execution <> StringJesuSplit.Length - 1 Then
                                                KnowledgeBase = KnowledgeBase & "|"
                                            End If
                                        Next

                                        KnowledgeBase = Replace(KnowledgeBase, "?", "M")

                                        Exit For
                                        'uspjesno ubacen jedan podatak


                                    Else
                                        ' The search ends even when no segment was changed. In
                                        ' that case KnowledgeBase keeps its "?" placeholders,
                                        ' because the "M" fill is skipped.
                                        Exit For
                                    End If

                                Else

                                    ' This is the backward fallback, at the negated longer offset.
                                    ' When it is Nothing too, the loop continues with the next
                                    ' candidate.
                                    Dim knowledge_Jura_minus As Server.Member = Cube.FromUniqueNameMemberOnDistance(jura.UniqueName, I_Day_Sign * -1)
                                    If knowledge_Jura_minus IsNot Nothing Then  'Nismo znali frormat dakle ne radi pa ovaj 
                                        SubmitStringFormat = MoguciFormat(knowledge_Jura_minus)
                                        Chunked_SubmitStringFormat = Split(SubmitStringFormat, "||||")
                                        FormatCells = Split(Chunked_SubmitStringFormat(1), "|")

                                        'Sad bi trebali gledat dal je mulo ili radlo
                                        If FormatCells(I_Format).Length = 2 Then 'Dakle radilo je pa cemo ubacit

                                            Dim StringJesuSplit() As String
                                            StringJesuSplit = Split(KnowledgeBase, "|")


                                            ' This is the same segment rewrite as for the forward
                                            ' neighbour, now driven by the backward neighbour's
                                            ' cell length.
                                            StringJesuSplit(I_Format) = Replace(StringJesuSplit(I_Format), "?", JaSamDatePart)

                                            KnowledgeBase = ""

                                            For I_Execution = 0 To StringJesuSplit.Length - 1
                                                KnowledgeBase = KnowledgeBase & StringJesuSplit(I_Execution)
                                                If I_Execution <> StringJesuSplit.Length - 1 Then
                                                    KnowledgeBase = KnowledgeBase & "|"
                                                End If
                                            Next

                                            KnowledgeBase = Replace(KnowledgeBase, "?", "M")

                                            Exit For

                                            'uspjesno ubacen jedan podatak

                                        ElseIf FormatCells(I_Format).Length = 1 Then

                                            Dim StringJesuSplit() As String
                                            StringJesuSplit = Split(KnowledgeBase, "|")


                                            ' A one-character neighbour cell collapses "??" within
                                            ' this segment only.
                                            StringJesuSplit(I_Format) = Replace(StringJesuSplit(I_Format), "??", JaSamDatePart)

                                            KnowledgeBase = ""

                                            For I_Execution = 0 To StringJesuSplit.Length - 1
                                                KnowledgeBase = KnowledgeBase & StringJesuSplit(I_Execution)
                                                If I_Execution <> StringJesuSplit.Length - 1 Then
                                                    KnowledgeBase = KnowledgeBase & "|"
                                                End If
                                            Next

                                            KnowledgeBase = Replace(KnowledgeBase, "?", "M")

                                            Exit For

                                            'uspjesno ubacen jedan podatak
                                        Else
                                            Exit For
                                        End If

                                    End If

                                End If

                            End If

                        End If

                        '3.Kompletno isto kao i 2. slucaj

                    ElseIf MoguciFormati(I_Format).Length = 1 Then

                        'Nema potrebe da provjeravamo jel se JaSamDatePart pojavlilo u prethodnim view-ovima,
                        ' u drugom starom CellFormatu nije se vec pojavilo u prethodnim view-ovima,
                        '  tako da ne moramo provjeravat kao u 2. slucaju.

                        Dim StringJesuSplit() As String
                        ' This is the same segment rewrite and "M" fill as above, with no
                        ' neighbour comparison at all.
                        StringJesuSplit = Split(KnowledgeBase, "|")


                        StringJesuSplit(I_Format) = Replace(StringJesuSplit(I_Format), "?", JaSamDatePart)

                        KnowledgeBase = ""

                        For I_Execution = 0 To StringJesuSplit.Length - 1
                            KnowledgeBase = KnowledgeBase & StringJesuSplit(I_Execution)
                            If I_Execution <> StringJesuSplit.Length - 1 Then
                                KnowledgeBase = KnowledgeBase & "|"
                            End If
                        Next

                        KnowledgeBase = Replace(KnowledgeBase, "?", "M")

                        Exit For

                        '4. ako se u nasem Format-u pojavljuje vise od dva slova zanemarujemo takav Format, nemoze to bit Format koji je alata zamislio 
                    ElseIf MoguciFormati(I_Format).Length < 1 Then

                    ElseIf MoguciFormati(I_Format).Length > 2 Then

                    End If

                Next

            Else 'MONTH,QUARTER,YEAR


                ' For other date parts both probes use a fixed distance of 4, forward first and
                ' then backward.
                For I_Format As Integer = 0 To MoguciFormati.Length - 1

                    'ovdj je napravlje formatu mulo i radlo
                    'moramo pitat dal radi il smo ju promasli
                    If MoguciFormati(I_Format).Length = 2 Then

                        ' The level needs at least four members for a probe; otherwise the
                        ' candidate is skipped.
                        If jura.Level.MemberCount > 3 Then 'MORAM U LEVEL
                            Dim knowledge_Jura_plus As Server.Member = Nothing
                            ' A member exactly four positions ahead is tried first. Nothing sends
                            ' the search to four positions back.
                            knowledge_Jura_plus = Cube.FromUniqueNameMemberOnDistance(jura.UniqueName, 4)

                            If knowledge_Jura_plus IsNot Nothing Then 'Znali smo format od jure

                                SubmitStringFormat = MoguciFormat(knowledge_Jura_plus)
                                Chunked_SubmitStringFormat = Split(SubmitStringFormat, "||||")
                                FormatCells = Split(Chunked_SubmitStringFormat(1), "|")


                                'Sad bi trebali gledat dal je mulo ili radlo
                                If FormatCells(I_Format).Length = 2 Then 'Dakle radilo je pa cemo ubacit


                                    ' As in the "W" branch, the replacement covers the whole
                                    ' pattern: "?" turns into the letter one for one.
                                    KnowledgeBase = Replace(KnowledgeBase, "?", JaSamDatePart)

                                    'uspjesno ubacen jedan podatak


                                ElseIf FormatCells(I_Format).Length = 1 Then

                                    ' Each "??" pair collapses to a single letter.
                                    KnowledgeBase = Replace(KnowledgeBase, "??", JaSamDatePart)


                                    'uspjesno ubacen jedan podatak


                                Else
                                End If

                                ' A found neighbour ends the search whether or not anything was
                                ' replaced.
                                Exit For

                            Else

                                ' This is the backward probe; if it is also Nothing, the next
                                ' candidate is tried.
                                Dim knowledge_Jura_minus As Server.Member = Cube.FromUniqueNameMemberOnDistance(jura.UniqueName, -4)
                                If knowledge_Jura_minus IsNot Nothing Then  'Nismo znali frormat dakle ne radi pa ovaj 

                                    SubmitStringFormat = MoguciFormat(knowledge_Jura_minus)
                                    Chunked_SubmitStringFormat = Split(SubmitStringFormat, "||||")
                                    FormatCells = Split(Chunked_SubmitStringFormat(1), "|")


                                    'Sad bi trebali gledat dal je mulo ili radlo
                                    If FormatCells(I_Format).Length = 2 Then 'Dakle radilo je pa cemo ubacit

                                        KnowledgeBase = Replace(KnowledgeBase, "?", JaSamDatePart)

                                        'uspjesno ubacen jedan podatak


                                    ElseIf FormatCells(I_Format).Length = 1 Then

                                        KnowledgeBase = Replace(KnowledgeBase, "??", JaSamDatePart)
                                        'uspjesno ubacen jedan podatak
                                    Else
                                    End If

                                    Exit For

                                End If

                            End If

                        End If

                        '3.Ako je format od jednog slovo 1. dan i 2. month  OR  1 month i 2. day (Tako cemo popraviti formatu,
                        '  ako je potrebno)
                    ElseIf MoguciFormati(I_Format).Length = 1 Then
                        ' A single-character candidate replaces every "?" without any check and
                        ' ends the search.
                        KnowledgeBase = Replace(KnowledgeBase, "?", JaSamDatePart)
                        Exit For

                        '4. ako se u nasem Format-u pojavljuje vise od dva slova zanemarujemo takav Format, nemoze to bit Format koji je alata zamislio
                    ElseIf MoguciFormati(I_Format).Length < 1 Then 'da bi se izbjeglo padanje u prazno

                    ElseIf MoguciFormati(I_Format).Length > 2 Then 'NEMA TIH SLUCAJEVA ( DO SADA NIJE BILO )

                    End If

                Next

            End If



            ' The result is the incoming pattern, filled only if some candidate resolved.
            Return KnowledgeBase

        End Function
        ''' <summary>
        ''' Scans the caption once with three states: unknown, letters and digits. It returns
        ''' CellSetup, FormatZaJuru and MogiCaption joined by "||||", and callers Split on "||||"
        ''' and take index 1 for the raw digit groups. A null caption would fail at Caption.Length.
        ''' </summary>
        Public Function MoguciFormat(ByVal Jura As Server.Member) As String
            Dim Caption As String
            Dim CellSetup As String
            Dim MogiCaption, PrviOddvojeniBroj, FormatZaJuru As String
            Dim DuzinaOpisa, IteratorUDuzinuOpisnogElementa, Brojac As Integer

            Caption = Jura.Caption

            ' Stanje is "Neznam" before the first character, "Slova" after a non-digit and
            ' "Brojeve" after a digit.
            Dim Stanje As String

            Stanje = "Neznam"
            'neznam, slova, broj


            CellSetup = ""
            PrviOddvojeniBroj = ""
            FormatZaJuru = ""
            MogiCaption = ""

            DuzinaOpisa = Caption.Length
            ' The group counter starts at 1 and grows only when digits follow letters. CChar keeps
            ' just the first character of its text, so from group 10 onward the marker written is
            ' "1".
            IteratorUDuzinuOpisnogElementa = 1
            ' Brojac is the 1-based position of the current character and is used to close the
            ' open quote at the last character.
            Brojac = 1


            ' Worked example "12/05/2020": CellSetup becomes 11|"/"|22|"/"|3333, FormatZaJuru
            ' becomes "12||05||2020" and MogiCaption becomes "11||22||3333".
            For Each Karakter As Char In Caption
                If Karakter = "0" Or Karakter = "1" Or Karakter = "2" Or Karakter = "3" Or Karakter = "4" Or Karakter = "5" Or Karakter = "6" Or Karakter = "7" Or Karakter = "8" Or Karakter = "9" Then
                    ' The group marker written for each digit is the current group number, not the
                    ' digit itself.
                    PrviOddvojeniBroj = CChar(IteratorUDuzinuOpisnogElementa.ToString)

                    If Stanje = "Neznam" Then
                        CellSetup = CellSetup + PrviOddvojeniBroj
                        FormatZaJuru = FormatZaJuru + Karakter
                        MogiCaption = MogiCaption + PrviOddvojeniBroj
                    ElseIf Stanje = "Slova" Then

                        ' A digit after letters starts a new group. The quote is closed, and "|"
                        ' separates the new group in all three strings.
                        IteratorUDuzinuOpisnogElementa = IteratorUDuzinuOpisnogElementa + 1
                        PrviOddvojeniBroj = CChar(IteratorUDuzinuOpisnogElementa.ToString)

                        CellSetup = CellSetup + """"
                        CellSetup = CellSetup + "|"
                        CellSetup = CellSetup + PrviOddvojeniBroj

                        FormatZaJuru = FormatZaJuru + "|"
                        FormatZaJuru = FormatZaJuru + Karakter

                        MogiCaption = MogiCaption + "|"
                        MogiCaption = MogiCaption + PrviOddvojeniBroj

                    ElseIf Stanje = "Brojeve" Then
                        CellSetup = CellSetup + PrviOddvojeniBroj
                        FormatZaJuru = FormatZaJuru + Karakter
                        MogiCaption = MogiCaption + PrviOddvojeniBroj
                    End If
                    Stanje = "Brojeve"
                Else
                    ' A leading non-digit opens a quote. The closing quote is added only when the
                    ' last character is reached in the letters or digits state.
                    If Stanje = "Neznam" Then
                        CellSetup = CellSetup + """"
                        CellSetup = CellSetup + Karakter
                    ElseIf Stanje = "Slova" Then
                        CellSetup = CellSetup + Karakter

                        ' At the last character the literal run is closed, so a caption ending in
                        ' letters still yields balanced quotes.
                        If Brojac = Caption.Length Then
                            CellSetup = CellSetup + """"
                        End If
                    ElseIf Stanje = "Brojeve" Then
                        ' Letters after digits close the digit run with "|" and open a quote.
                        ' FormatZaJuru and MogiCaption get "|" here and another when digits
                        ' resume, which gives the empty cells between groups.
                        CellSetup = CellSetup + "|"
                        CellSetup = CellSetup + """"
                        CellSetup = CellSetup + Karakter
                        If Brojac = Caption.Length Then
                            CellSetup = CellSetup + """"
                        End If
                        FormatZaJuru = FormatZaJuru + "|"
                        MogiCaption = MogiCaption + "|"
                    End If
                    Stanje = "Slova"
                End If

                Brojac = Brojac + 1
            Next

            ' Runs are replaced longest first, so four equal markers become "yyyy", three "???",
            ' two "??" and one "?". Only markers 1 to 5 are rewritten. The example becomes
            ' ??|"/"|??|"/"|yyyy, and a five-digit run "11111" becomes "yyyy?".
            CellSetup = Replace(CellSetup, "5555", "yyyy")
            CellSetup = Replace(CellSetup, "4444", "yyyy")
            CellSetup = Replace(CellSetup, "3333", "yyyy")
            CellSetup = Replace(CellSetup, "2222", "yyyy")
            CellSetup = Replace(CellSetup, "1111", "yyyy")

            CellSetup = Replace(CellSetup, "555", "???")
            CellSetup = Replace(CellSetup, "444", "???")
            CellSetup = Replace(CellSetup, "333", "???")
            CellSetup = Replace(CellSetup, "222", "???")
            CellSetup = Replace(CellSetup, "111", "???")

            CellSetup = Replace(CellSetup, "55", "??")
            CellSetup = Replace(CellSetup, "44", "??")
            CellSetup = Replace(CellSetup, "33", "??")
            CellSetup = Replace(CellSetup, "22", "??")
            CellSetup = Replace(CellSetup, "11", "??")

            CellSetup = Replace(CellSetup, "5", "?")
            CellSetup = Replace(CellSetup, "4", "?")
            CellSetup = Replace(CellSetup, "3", "?")
            CellSetup = Replace(CellSetup, "2", "?")
            CellSetup = Replace(CellSetup, "1", "?")

            ' The "||||" separators let callers Split into three parts. An empty caption yields
            ' "||||||||", which splits into three empty strings.
            CellSetup = CellSetup + "||||"
            CellSetup = CellSetup + FormatZaJuru
            CellSetup = CellSetup + "||||"
            CellSetup = CellSetup + MogiCaption

            Return CellSetup
        End Function
        ''' <summary>
        ''' Compares the numeric value of the level type with ten fixed values and returns the label
        ''' of the matching branch. Any other value, including combinations not listed, yields
        ''' "Regular".
        ''' </summary>
        Public Function TipVremenskeRazine(ByVal TipRazine As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LevelTypeEnum) As String
            Dim ovajbajbota As String
            ' The label is built on an empty string, so every path returns exactly one branch's
            ' text.
            ovajbajbota = ""
            If TipRazine = 1 Then
                ovajbajbota = ovajbajbota + "Svi"


            ElseIf TipRazine = 20 Then
                ovajbajbota = ovajbajbota + "Godina"

            ElseIf TipRazine = 36 Then
                ovajbajbota = ovajbajbota + "Polugodina"

            ElseIf TipRazine = 68 Then
                ovajbajbota = ovajbajbota + "Kvartal"

            ElseIf TipRazine = 132 Then
                ovajbajbota = ovajbajbota + "Mjesec"

            ElseIf TipRazine = 260 Then
                ovajbajbota = ovajbajbota + "Tjedan"

            ElseIf TipRazine = 516 Then
                ovajbajbota = ovajbajbota + "Dan"

            ElseIf TipRazine = 772 Then
                ovajbajbota = ovajbajbota + "Sat"

            ElseIf TipRazine = 1028 Then
                ovajbajbota = ovajbajbota + "Minuta"

            ElseIf TipRazine = 2052 Then
                ovajbajbota = ovajbajbota + "Sekunda"

            Else

                ovajbajbota = ovajbajbota + "Regular"

            End If
            Return ovajbajbota
        End Function
#End Region

    End Class
End Namespace
