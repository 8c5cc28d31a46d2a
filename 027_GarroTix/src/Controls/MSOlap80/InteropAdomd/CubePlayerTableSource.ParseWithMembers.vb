' Splits the MDX WITH clause of the current query result into one string per calculated MEMBER or
' SET definition and stores them in WithMembersCollection. ParseWithMembers turns CRLF line breaks
' into pipes, then walks the text one character at a time through a small state machine. The
' states are: look for a keyword, read the keyword, collect the name up to AS, then collect the
' definition until the next MEMBER or SET keyword or the end of the text. Each entry holds the
' keyword, the name and the definition, joined by the "||€€||€€||" separator. Brackets and quotes
' are tracked so that AS, MEMBER or SET inside a bracketed name or a quoted string is not taken as
' a keyword. DoWeHaveWithMembers and DoWeHaveWithSets answer with a plain substring test on the
' same piped, upper-cased text.
Imports GarroTix.Orion.Core
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Controls.MSOlap80.ADOMD
Imports GarroTix.Controls.MSOlap80.InteropAdomd
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.ADOMD.AdomDClient
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.CommandProcessors
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.DimensionSelector
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.Htmls
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.XMLA
Imports System.Windows.Forms
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.SubTotals

Namespace Controls.MSOlap80.InteropAdomd
Partial Public Class CubePlayerTableSource
    Inherits CubePlayerBaseSource
    Implements GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.IQueryGridSyle

#Region "WITH Member Stuff"

    ''' <summary>
    ''' Both branches below create a fresh collection, so each call discards earlier entries. For
    ''' example, "MEMBER [Measures].[Profit] AS [Measures].[Sales]-[Measures].[Cost]" yields one
    ''' entry: "MEMBER", separator, "[Measures].[Profit]", separator,
    ''' "[Measures].[Sales]-[Measures].[Cost]". A name that never reaches AS adds nothing.
    ''' </summary>
    Private Sub ParseWithMembers()
        'Collect the WITH Members out of the WITH Clause.
        If WithMembersCollection Is Nothing = True Then
            WithMembersCollection = New GarroTix.Strings.CPStrings
        Else
            WithMembersCollection = New GarroTix.Strings.CPStrings
        End If

        Dim withstuffInLines As String = Me.QueryTableResult.WithClause
        ' Line breaks become pipes so the keyword windows below can treat a line end like a space;
        ' a lone CR or LF is left as it is.
        Dim withstuffPipes As String = Replace(withstuffInLines, vbCrLf, "|")

        Dim WeHaveWithMembers As Boolean = Me.DoWeHaveWithMembers()
        Dim WeHaveWithSets As Boolean = Me.DoWeHaveWithSets()

        Dim sMember As String = ""
        Dim iMemberLength As Integer = 0

        'Go thru one char at a time.
        Dim i As Integer
        ' sWithClause is the same piped text as withstuffPipes; the loop bound uses one and the
        ' character reads use the other.
        Dim sWithClause = withstuffPipes
        Dim bIsMember As Boolean = False
        Dim bIsSet As Boolean = False
        ' The If/ElseIf chain below tests bIsMember/bIsSet, then bWeAreInMemberName, then
        ' bWeWaitForAs, then bWeAreInSubStuff, so only the first true flag decides how a character
        ' is handled.
        Dim bWeWaitForAs As Boolean = False
        Dim bWeAreInMemberName As Boolean = False
        Dim bWeAreInSubStuff As Boolean = False
        Dim bPossibleMemberBeginning As String = ""
        Dim MemberLength As Integer = 0
        Dim MemberEnd As Integer = 0

        'Used for Member Name detection and creation.
        Dim MemberSynopsis As String = ""
        ' Collects the keyword letters; it is cleared only once they spell MEMBER or SET.
        Dim ReadingMEMBER As String = ""
        Dim ReadingMemberName As String = ""
        ' Holds the name between the keyword and AS, including its brackets.
        Dim ReadingSubStuffInsideMember As String = ""
        ' The entry being built: keyword, separator, name, separator, definition.
        Dim WithMembersParticipants As String = ""
        ' True while inside a bracketed name, so an AS there is ignored and spaces are kept.
        Dim WaitforBracket As Boolean = False
        ' The closing character expected inside the definition: "]" after a bracket, or the same
        ' quote that opened; empty when outside both.
        Dim SubStuffClose As String = ""

        Dim NumHardCodedMembers As Integer

        Try
            For i = 0 To withstuffPipes.Length - 1
                ' The keyword ends at a bracket, pipe, space or quote. The test is
                ' case-insensitive, so "member" and "Set" also match.
                If bIsMember = True Or bIsSet = True Then
                    'We are reading the MEMBER or SET keyword.
                    If sWithClause(i) = "[" Or sWithClause(i) = "|" Or sWithClause(i) = vbCrLf Or sWithClause(i) = " " Or sWithClause(i) = """" Or sWithClause(i) = "'" Then
                        'This detects the end of the MEMBER or SET keyword.
                        If bIsMember = True Then
                            If ReadingMEMBER.ToUpper = "MEMBER" Then
                                'Participants created.
                                'MEMBER||€€||€€||  (Empty, no MEMBER NAME and no MEMBER DEFINITION) 
                                WithMembersParticipants = "MEMBER||€€||€€||"
                                bIsMember = False
                                bWeWaitForAs = True
                                ReadingMEMBER = ""
                            Else
                            End If

                        ElseIf bIsSet = True Then
                            If ReadingMEMBER.ToUpper = "SET" Then
                                'SET||€€||€€||  (Empty, no SET NAME and no SET DEFINITION) 
                                WithMembersParticipants = "SET||€€||€€||"
                                bIsSet = False
                                bWeWaitForAs = True
                                ReadingMEMBER = ""
                            Else
                            End If
                        End If
                        ' When a bracket ends the keyword, as in "MEMBER[X]", it becomes the first
                        ' character of the name and bracket mode starts, because the next
                        ' character is handled by the AS-wait branch.
                        If bWeWaitForAs = True And sWithClause(i) = "[" Then
                            ReadingSubStuffInsideMember = ReadingSubStuffInsideMember & sWithClause(i)
                            WaitforBracket = True
                        End If

                    Else
                        'We are getting MEMBER... or SET...
                        ReadingMEMBER = ReadingMEMBER & sWithClause(i)
                    End If

                ElseIf bWeAreInMemberName = True Then
                    If sWithClause(i) = "[" Or sWithClause(i) = "|" Or sWithClause(i) = vbCrLf Or sWithClause(i) = " " Or sWithClause(i) = """" Or sWithClause(i) = "'" Then
                        'MEMBER NAME DONE   
                    Else
                        'MEMBER NAME GETTING
                        ReadingMemberName = ReadingMemberName & sWithClause(i)
                    End If


                ElseIf bWeWaitForAs = True Then
                    'We are expecting the AS statement.
                    If (i + 3) < sWithClause.Length Then
                        'It could be 1 space OR PIPE before and after AS.
                        Dim as4chars As String = sWithClause(i) & sWithClause(i + 1) & sWithClause(i + 2) & sWithClause(i + 3)
                        as4chars = as4chars.ToUpper
                        ' Blanking the window inside a bracketed name keeps a name such as "[Gross
                        ' AS Net]" from matching.
                        If WaitforBracket = True Then as4chars = ""
                        ' AS must have a space or pipe before it and a space, quote, apostrophe,
                        ' bracket or pipe after it. In "[X] AS [Y]", the match starts at the space
                        ' after "]".
                        If as4chars = " AS " Or as4chars = " AS'" Or as4chars = " AS""" _
                        Or as4chars = " AS[" Or as4chars = " AS|" _
                        Or as4chars = "|AS " Or as4chars = "|AS'" Or as4chars = "|AS""" _
                        Or as4chars = "|AS[" Or as4chars = "|AS|" Then
                            ' The name is closed with the separator here, so the entry now reads
                            ' keyword, separator, name, separator, ready for the definition.
                            WithMembersParticipants = WithMembersParticipants & ReadingSubStuffInsideMember & "||€€||€€||"
                            bWeWaitForAs = False
                            ' Plus the loop step, this skips AS and the space or pipe after it.
                            ' A quote or bracket right after AS stays in the definition.
                            If sWithClause(i + 3) = " " Or sWithClause(i + 3) = "|" Then
                                i = i + 3
                            Else
                                i = i + 2
                            End If

                            'Reset reading member name and start reading the definition.
                            ReadingSubStuffInsideMember = ""
                            bWeAreInSubStuff = True

                        ElseIf WaitforBracket = True Then
                            ' Inside a name, "]]" is an escaped bracket: both characters are kept
                            ' and the loop skips the second, so "[A]]B]" stays one name. A single
                            ' "]" ends bracket mode.
                            If sWithClause(i) = "]" Then
                                If (i + 1) < sWithClause.Length Then
                                    If sWithClause(i + 1) = "]" Then
                                        ReadingSubStuffInsideMember = ReadingSubStuffInsideMember & sWithClause(i) & sWithClause(i + 1)
                                        i = i + 1
                                    Else
                                        ReadingSubStuffInsideMember = ReadingSubStuffInsideMember & sWithClause(i)
                                        WaitforBracket = False
                                    End If
                                Else
                                    'This is EDGE/END of string?
                                    'We shouldn't come here.
                                    'But lets take care of it anyway.
                                    ReadingSubStuffInsideMember = ReadingSubStuffInsideMember & sWithClause(i)
                                End If
                            Else
                                ReadingSubStuffInsideMember = ReadingSubStuffInsideMember & sWithClause(i)
                            End If

                        Else
                            ' Outside brackets, spaces and pipes are dropped, so "[Measures]. [X]"
                            ' is stored as "[Measures].[X]". A stray "]" is kept.
                            If sWithClause(i) = "[" Then
                                ReadingSubStuffInsideMember = ReadingSubStuffInsideMember & sWithClause(i)
                                WaitforBracket = True

                            ElseIf sWithClause(i) = "]" Then
                                ReadingSubStuffInsideMember = ReadingSubStuffInsideMember & sWithClause(i)
                                WaitforBracket = False

                            ElseIf sWithClause(i) = " " Then
                                'Spaces outside brackets are not part of the member name.

                            ElseIf sWithClause(i) = "|" Then
                                'Line breaks are pipes here.
                                WaitforBracket = False

                            Else
                                ReadingSubStuffInsideMember = ReadingSubStuffInsideMember & sWithClause(i)
                            End If
                        End If
                    Else
                        If Debugger.IsAttached Then Debugger.Break()
                    End If


                ElseIf bWeAreInSubStuff = True Then
                    ' Inside a bracket or quote, every character is copied unchanged and the
                    ' keyword checks are skipped, so "MEMBER" inside a string does not split the
                    ' entry.
                    If SubStuffClose <> "" Then
                        If sWithClause(i) = SubStuffClose Then
                            ' An escaped "]]" is copied whole and stays inside the bracket. A
                            ' doubled quote closes here, and the next character reopens it through
                            ' the check further down, so 'It''s' is copied whole.
                            If SubStuffClose = "]" AndAlso (i + 1) < sWithClause.Length AndAlso sWithClause(i + 1) = "]" Then
                                MemberSynopsis = MemberSynopsis & sWithClause(i)
                                i = i + 1
                            Else
                                SubStuffClose = ""
                            End If
                        End If
                        MemberSynopsis = MemberSynopsis & sWithClause(i)
                        GoTo NextI
                    End If
                    ' DETECT IF WE ARE AT THE NEXT MEMBER
                    'OR SET DEFINITION
                    If (i + 7) < sWithClause.Length Then
                        ' Outside quotes and brackets, " MEMBER " or " SET " in a definition
                        ' ends that definition and starts a new entry.
                        Dim as8chars As String = sWithClause(i) & sWithClause(i + 1) & sWithClause(i + 2) & sWithClause(i + 3) & sWithClause(i + 4) & sWithClause(i + 5) & sWithClause(i + 6) & sWithClause(i + 7)
                        as8chars = as8chars.ToUpper
                        ' A new keyword needs a space or pipe before it. On a match, the finished
                        ' entry is stored and a new MEMBER entry starts, waiting for its name.
                        If as8chars = " MEMBER " Or as8chars = " MEMBER[" Or as8chars = " MEMBER|" _
                        Or as8chars = "|MEMBER " Or as8chars = "|MEMBER[" Or as8chars = "|MEMBER|" Then
                            'Hit Defined Member name SO FAR at this point.
                            WithMembersParticipants = WithMembersParticipants & MemberSynopsis
                            ' Plus the loop step, this skips the keyword and the space or pipe
                            ' after it. A bracket after it is left to start the name.
                            If sWithClause(i + 7) = "[" Then i = i + 6 Else i = i + 7
                            WithMembersCollection.Add(WithMembersParticipants)
                            bWeAreInSubStuff = False
                            bWeWaitForAs = True
                            WithMembersParticipants = "MEMBER||€€||€€||"
                            MemberSynopsis = ""
                            GoTo NextI
                        End If
                    End If
                    ' SET gets the same handling with a five-character window, checked after
                    ' MEMBER.
                    If (i + 4) < sWithClause.Length Then
                        Dim as5chars As String = sWithClause(i) & sWithClause(i + 1) & sWithClause(i + 2) & sWithClause(i + 3) & sWithClause(i + 4)
                        as5chars = as5chars.ToUpper
                        If as5chars = " SET " Or as5chars = " SET[" Or as5chars = " SET|" _
                        Or as5chars = "|SET " Or as5chars = "|SET[" Or as5chars = "|SET|" Then
                            'Hit Defined Member name SO FAR at this point.
                            WithMembersParticipants = WithMembersParticipants & MemberSynopsis
                            ' With i on the space in " SET [S]", i+4 is also a space, so i becomes
                            ' i+4 and the loop step lands on "[", which opens the name in the
                            ' AS-wait branch.
                            If sWithClause(i + 4) = "[" Then i = i + 3 Else i = i + 4
                            WithMembersCollection.Add(WithMembersParticipants)
                            bWeAreInSubStuff = False
                            bWeWaitForAs = True
                            WithMembersParticipants = "SET||€€||€€||"
                            MemberSynopsis = ""
                            GoTo NextI
                        End If
                    End If

                    ' Opening a bracket or quote switches the definition into copy-unchanged mode
                    ' until SubStuffClose is seen.
                    If sWithClause(i) = "[" Then
                        SubStuffClose = "]"
                    ElseIf sWithClause(i) = """" Or sWithClause(i) = "'" Then
                        SubStuffClose = sWithClause(i)
                    End If

                    MemberSynopsis = MemberSynopsis & sWithClause(i)

                Else
                    'We are looking for a MEMBER or SET
                    If sWithClause(i) = "M" Or sWithClause(i) = "m" Then
                        bIsMember = True
                        ReadingMEMBER = ReadingMEMBER & sWithClause(i)

                    ElseIf sWithClause(i) = "S" Or sWithClause(i) = "s" Then
                        bIsSet = True
                        ReadingMEMBER = ReadingMEMBER & sWithClause(i)

                    Else
                        'This is just garbage.
                    End If
                End If

NextI:
            Next

            ' After the loop, an entry is stored only if it reached its definition. One cut off
            ' while reading the keyword or waiting for AS is dropped.
            If bIsMember = True Or bIsSet = True Then
                'Then the Ending was not what we expected.

            ElseIf bWeAreInSubStuff = True Then
                WithMembersParticipants = WithMembersParticipants & MemberSynopsis
                WithMembersCollection.Add(WithMembersParticipants)

            End If

        Catch ex As Exception
            'Return all the members we found up to this point.
        End Try

        NumHardCodedMembers = 0

    End Sub

    ''' <summary>
    ''' Returns True when the upper-cased, piped clause contains MEMBER followed by a space, pipe or
    ''' bracket anywhere. What comes before the word is not checked, and any text that passes the "
    ''' MEMBER " test also passes "MEMBER ".
    ''' </summary>
    Private Function DoWeHaveWithMembers() As Boolean
        Dim withstuffInLines As String = Me.QueryTableResult.WithClause
        Dim withstuffPipes As String = Replace(withstuffInLines, vbCrLf, "|")

        withstuffPipes = withstuffPipes.ToUpper

        If withstuffPipes.Contains(" MEMBER ") = True Or withstuffPipes.Contains("MEMBER ") = True Or _
        withstuffPipes.Contains("MEMBER|") = True Or withstuffPipes.Contains("MEMBER[") = True Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Same substring test as DoWeHaveWithMembers, for SET followed by a space, pipe or bracket,
    ''' including where SET ends a longer word or sits inside a quoted string.
    ''' </summary>
    Private Function DoWeHaveWithSets() As Boolean
        Dim withstuffInLines As String = Me.QueryTableResult.WithClause
        Dim withstuffPipes As String = Replace(withstuffInLines, vbCrLf, "|")

        withstuffPipes = withstuffPipes.ToUpper

        If withstuffPipes.Contains(" SET ") = True Or withstuffPipes.Contains("SET ") = True Or _
        withstuffPipes.Contains("SET|") = True Or withstuffPipes.Contains("SET[") = True Then
            Return True
        Else
            Return False
        End If
    End Function

#End Region

End Class
End Namespace
