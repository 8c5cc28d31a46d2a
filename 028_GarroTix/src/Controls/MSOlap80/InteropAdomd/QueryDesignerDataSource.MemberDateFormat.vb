' Derives a format string for a member of a time hierarchy in the cube, and rewrites member unique
' names into a quoted path form. DajMiFormat resolves the member through Me.Cube and splits the
' per-level strings that MoguciFormat returns. It then picks a format from the level's SubType or
' from OdabraniVremenskiIndeks. As a last resort it uses KojiJeTipMogLevela, which guesses the
' level kind from how many children the member's parent has. Most branches pass the chosen letter
' to PogodiFormat, while some subtypes and a declined half-year guess stop with a message box and
' return "Y". DajMiFormat_1 and DajMiFormat_2 share the same unique-name rewriting.
Imports GarroTix.Controls.MSOlap80.AdomdControlBase
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server


Namespace Controls.MSOlap80.InteropAdomd
    Partial Public Class QueryDesignerDataSource
        Inherits AdomdControlBase.BaseToolBarListView


        Public Function DajMiFormat(ByVal AMember As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member) As String
            Dim vremeMember As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member = Nothing

            Dim InitialLevelDepth As Integer = 0
            Dim levela As Integer = 0
            Dim formatString As String = ""
            Dim Proveri As Boolean = False
            Dim NeIkoni1 As Boolean = True
            Dim koTipSveDok As String = ""
            Dim indeksLevelaNovo As Integer = 0
            Try
                ' Only the resolution and the first lookups are inside the Try. A missing member
                ' or any exception here returns a single space, while failures further down, in
                ' MoguciFormat or PogodiFormat, propagate to the caller.
                vremeMember = Me.Cube.MemberFromUniqueName(AMember.UniqueName)
                If vremeMember IsNot Nothing Then
                    InitialLevelDepth = CType(vremeMember, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.BaseMember).LevelDepth
                    levela = CType(vremeMember, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member).Heirarchy.Levels.Count
                    formatString = TipVremenskeRazine(vremeMember.Level.SubType)
                Else
                    Return " "
                End If
            Catch ex As Exception
                Return " "
            End Try

            If (levela > 2 = True) Then
                NeIkoni1 = True
            Else
                Proveri = True
            End If

            ' Builds koTipSveDok from the TipVremenskeRazine text of each hierarchy level, joined
            ' by "|". There is no trailing separator because the bar is added only while
            ' indeksLevelaNovo is below the level count, so three levels give "a|b|c".
            For Each vrstaLevela In CType(vremeMember, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member).Heirarchy.Levels
                indeksLevelaNovo = indeksLevelaNovo + 1
                koTipSveDok = koTipSveDok + TipVremenskeRazine(vrstaLevela.SubType)
                If indeksLevelaNovo < levela Then
                    koTipSveDok = koTipSveDok + "|"
                End If

            Next

            Dim sviDOk As String() = Split(koTipSveDok, "|")
            ' MoguciFormat's result is read as three sections separated by "||||": level elements,
            ' keys and captions.
            Dim elementiLevelaUN As String = Me.MoguciFormat(vremeMember)

            ' Sections 1 and 2 are indexed unconditionally, so the string must contain at least
            ' two "||||" separators or this throws.
            Dim podeliString As String() = Split(elementiLevelaUN, "||||")

            elementiLevelaUN = podeliString(0)
            Dim keyUN As String() = Split(podeliString(1), "|")
            Dim gajmjUN As String = podeliString(2)
            Dim captionUN As String() = Split(gajmjUN, "|")

            Dim elementiLevela As String() = Split(elementiLevelaUN, "|")

            ' Dropping the bars turns the level elements into one run of characters. The all and
            ' year cases return it unchanged, and the quarter case only swaps "?" for "Q".
            elementiLevelaUN = Replace(elementiLevelaUN, "|", "")


            ' The switch reads the subtype of AMember's level, not of the re-resolved vremeMember.
            ' Numeric cases compare the raw SubType value: 132, 260 and 516 go to PogodiFormat
            ' with "M", "W" and "d", and 772, 1028 and 2052 show a message and return "Y".
            Select Case AMember.Level.SubType
                Case LevelTypeEnum.tlAll

                Case LevelTypeEnum.tlYear

                Case LevelTypeEnum.tlHalfYear
                    MessageBox.Show("'Half Year' type calculation currently not supported.", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Return "Y"
                Case LevelTypeEnum.tlQuarter
                    elementiLevelaUN = Replace(elementiLevelaUN, "?", "Q")
                Case 132

                    elementiLevelaUN = Me.PogodiFormat(vremeMember, podeliString, "M")
                Case 260

                    elementiLevelaUN = Me.PogodiFormat(vremeMember, podeliString, "W")

                Case 516

                    elementiLevelaUN = Me.PogodiFormat(vremeMember, podeliString, "d")

                Case 772
                    MessageBox.Show("'Hour' type calculation currently not supported.", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Return "Y"
                Case 1028
                    MessageBox.Show("'Minute' type calculation currently not supported.", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Return "Y"
                Case 2052
                    MessageBox.Show("'Second' type calculation currently not supported.", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Return "Y"
                Case Else
                    ' Unmatched subtypes fall back to OdabraniVremenskiIndeks, with two values per
                    ' letter: 1 or 2 give d, 3 or 7 give W, 4 or 8 give M, and 5 or 9 give Q.
                    ' Values 6 and 10 keep the level elements as they are.
                    If OdabraniVremenskiIndeks = 1 Or OdabraniVremenskiIndeks = 2 Then   'dan
                        elementiLevelaUN = Me.PogodiFormat(vremeMember, podeliString, "d")

                    ElseIf OdabraniVremenskiIndeks = 3 Or OdabraniVremenskiIndeks = 7 Then 'week
                        elementiLevelaUN = Me.PogodiFormat(vremeMember, podeliString, "W")

                    ElseIf OdabraniVremenskiIndeks = 4 Or OdabraniVremenskiIndeks = 8 Then   'mont
                        elementiLevelaUN = Me.PogodiFormat(vremeMember, podeliString, "M")

                    ElseIf OdabraniVremenskiIndeks = 5 Or OdabraniVremenskiIndeks = 9 Then   'kvar
                        elementiLevelaUN = Me.PogodiFormat(vremeMember, podeliString, "Q")

                    ElseIf OdabraniVremenskiIndeks = 6 Or OdabraniVremenskiIndeks = 10 Then    'year

                    Else
                        ' Any other index guesses the letter from the parent's child count. An "H"
                        ' guess asks the user, where No returns "Y" and Yes formats with "Y".
                        Dim odluka As String = Me.KojiJeTipMogLevela(vremeMember)
                        If odluka = "H" Then
                            If MessageBox.Show("'Half Year' type calculation currently not supported." & vbCrLf & " Do you want to continue?", "CubePlayer", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.No Then
                                Return "Y"
                            Else
                                elementiLevelaUN = Me.PogodiFormat(vremeMember, podeliString, "Y")

                            End If
                        Else
                            elementiLevelaUN = Me.PogodiFormat(vremeMember, podeliString, odluka)

                        End If
                    End If
            End Select
            ' PogodiFormat's result may still contain bars, so they are stripped again before
            ' returning.
            elementiLevelaUN = Replace(elementiLevelaUN, "|", "")

            Return elementiLevelaUN

        End Function
        Public Function DajMiFormat_1(ByVal AMember As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member) As String
            Dim vremeMember As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member = Nothing

            Dim InitialLevelDepth As Integer = 0
            Dim CurrDepth As Integer = 0
            Dim MemberUniqueName As String
            Dim LevelUniqueName As String
            Dim HierarchyUniqueName As String
            Dim pretvoriUN As String
            Dim cutOut As String
            Dim keyPrefix As String
            Dim keyPostfix As String = ""
            Dim Proveri As Boolean = False
            Dim NeIkoni1 As Boolean = True
            Dim koTipSveDok As String = ""
            Dim indeksLevela As Integer = 0



            ' Rewrites the unique name into a path that starts with "#" and separates names with
            ' "].[" quoted on both sides. For example, with hierarchy [Time] and member
            ' [Time].[2020].[Q1], the name becomes #2020].[Q1], then #2020"].["Q1], and finally
            ' #2020"].["Q1 once the last character is cut.
            MemberUniqueName = AMember.UniqueName

            LevelUniqueName = AMember.Level.UniqueName
            HierarchyUniqueName = CType(AMember, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.BaseMember).HierarchyUniqueName

            cutOut = ""
            keyPrefix = ""
            pretvoriUN = ""

            ' The keyed ".&[" prefix must be tested first, since a plain ".[" replacement would
            ' not match it. Replace substitutes every occurrence of the prefix, not only the
            ' leading one.
            If MemberUniqueName.StartsWith(HierarchyUniqueName + ".&[") Then
                pretvoriUN = MemberUniqueName.Replace(HierarchyUniqueName + ".&[", "#")
                keyPrefix = HierarchyUniqueName + ".&["
            Else
                pretvoriUN = MemberUniqueName.Replace(HierarchyUniqueName + ".[", "#")
                keyPrefix = HierarchyUniqueName + ".["
            End If

            pretvoriUN = pretvoriUN + cutOut

            ' Only one separator style is rewritten per name. If any "].&[" appears, plain "].["
            ' separators in the same name stay as they are.
            If pretvoriUN.Contains("].&[") Then
                pretvoriUN = pretvoriUN.Replace("].&[", """].[""")
            Else
                pretvoriUN = pretvoriUN.Replace("].[", """].[""")
            End If

            ' Removes the final character, which for a bracketed unique name is the closing "]".
            pretvoriUN = pretvoriUN.Substring(0, pretvoriUN.Length - 1)

            Return pretvoriUN
        End Function

        Private Function DajMiFormat_2(ByVal AMember As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member, ByVal ParentMemberUN As String) As String
            Dim vremeMember As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member = Nothing

            Dim InitialLevelDepth As Integer = 0
            Dim CurrDepth As Integer = 0
            Dim MemberUniqueName As String
            Dim LevelUniqueName As String
            Dim HierarchyUniqueName As String
            Dim pretvoriUN As String
            Dim cutOut As String
            Dim keyPrefix As String
            Dim Proveri As Boolean = False
            Dim NeIkoni1 As Boolean = True
            Dim koTipSveDok As String = ""
            Dim indeksLevela As Integer = 0
            Dim keyPostfix As String = ""
            Dim memberName As String = ""
            ' ParentMemberUN is split on "||". With the default step of +1, the loop body runs
            ' only when there are exactly two parts, once with i = 1, and it checks whether the
            ' first part contains the second.
            If Not String.IsNullOrEmpty(ParentMemberUN) Then
                Dim pod As String() = Split(ParentMemberUN, "||")
                If pod.Length > 1 Then

                    For i As Integer = pod.Length - 1 To 1
                        If pod(i - 1).Contains(pod(i)) Then
                            memberName = pod(i)
                        Else
                            pod(i) = "NISTANISTA"
                        End If
                    Next
                Else

                End If
            Else

            End If

            ' The returned string is built from AMember alone, by the same steps as DajMiFormat_1.
            MemberUniqueName = AMember.UniqueName

            LevelUniqueName = AMember.Level.UniqueName
            HierarchyUniqueName = CType(AMember, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.BaseMember).HierarchyUniqueName

            cutOut = ""
            keyPrefix = ""
            pretvoriUN = ""

            If MemberUniqueName.StartsWith(HierarchyUniqueName + ".&[") Then
                pretvoriUN = MemberUniqueName.Replace(HierarchyUniqueName + ".&[", "#")
                keyPrefix = HierarchyUniqueName + ".&["
            Else
                pretvoriUN = MemberUniqueName.Replace(HierarchyUniqueName + ".[", "#")
                keyPrefix = HierarchyUniqueName + ".["
            End If

            pretvoriUN = pretvoriUN + cutOut

            If pretvoriUN.Contains("].&[") Then
                pretvoriUN = pretvoriUN.Replace("].&[", """].[""")

            Else
                pretvoriUN = pretvoriUN.Replace("].[", """].[""")

            End If

            pretvoriUN = pretvoriUN.Substring(0, pretvoriUN.Length - 1)


            Return pretvoriUN
        End Function

        Public Function KojiJeTipMogLevela(ByVal jura As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member) As String
            ' Classifies the level by the child count of the member's parent, testing the rules in
            ' order so the first match wins. A count of 28–31, 88–92 or over 360 gives "d"; 7 or
            ' 52–54 gives "W"; 4 gives "Q"; and 12, 6 or 3 gives "M". For example, a parent with
            ' 30 children yields "d".
            Dim godina As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member = Me.Cube.FromUniqueNameParent(jura.UniqueName)
            Dim brojDeca As Integer = godina.TrueChildCount
            Dim pretPretStringOdluke As String = ""
            Dim odluka As Boolean = False
            odluka = (brojDeca > 27 And brojDeca < 32) Or (brojDeca > 87 And brojDeca < 93) Or (brojDeca > 360)
            ' A Boolean compared with 0 is true exactly when the Boolean is True, so each If tests
            ' the condition just assigned.
            If odluka <> 0 Then Return "d"
            odluka = (brojDeca = 7 Or (brojDeca > 51 And brojDeca < 55))

            If odluka <> 0 Then Return "W"
            odluka = (brojDeca = 4)
            If odluka <> 0 Then Return "Q"
            odluka = (brojDeca = 12 Or brojDeca = 6 Or brojDeca = 3)
            If odluka <> 0 Then Return "M"
            odluka = brojDeca = 2
            ' Two children give "H" when the parent sits at depth 1 and "Q" when it is deeper. At
            ' depth 0 the check falls through to "Y", as does any count that no rule matches, such
            ' as 10 children.
            If odluka <> 0 Then
                If CType(godina, BaseMember).LevelDepth = 1 Then Return "H"
                If CType(godina, BaseMember).LevelDepth > 1 Then Return "Q"
            End If
            Return "Y"

        End Function



    End Class

End Namespace
