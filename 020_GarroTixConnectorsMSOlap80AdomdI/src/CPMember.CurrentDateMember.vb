' Both functions build the text of an MDX StrToMember call that names a member by formatting
' today's date, shifted by offsets, into a caption pattern. The server evaluates that text at
' query time because Year(now()), Month(now()) and Day(now()) stay inside the string. Each
' function splits an offset descriptor on "|". A first slot of "W" or "Q" selects week or quarter
' mode, where a SINGLE or DOUBLE token in the pattern becomes a Datepart number formatted as "#"
' or "0#". Any other first slot makes slots 0, 2 and 4 the year, month and day offsets. DajYMD
' anchors the member at the parent's level; DajYMD_1 can anchor it on a path cut from the parent
' member's unique name and also handles half-year tokens.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Constants

Partial Public Class CPMember
    Inherits CPFunctionMember
    Implements ILocalization

    ''' <summary>
    ''' Produces StrToMember("&lt;level&gt;.["+&lt;date text&gt;+"]"), where the date text comes
    ''' from the pattern MojF and the descriptor Pomak. For example, with Pomak in quarter mode and
    ''' slot 1 equal to "+0", MojF "yyyy|SINGLEQ" yields Format(DateSerial(..),"yyyy") +
    ''' Format(Datepart("q",DateSerial(..)),"#"), which gives a caption like 20203 in the third
    ''' quarter.
    ''' </summary>
    Public Function DajYMD(ByVal MojF As String) As String

        ' Stays "" and is returned unchanged when Pomak splits into no elements.
        Dim cStrToMember As String = ""

        Dim mStrPomakTemp As String

        Dim strSinglePeriod As String
        Dim strDoublePeriod As String

        Dim MojaOsnova As String
        Dim intTipOsnov As Integer
        Dim strDatum As String

        Dim intPozicijaKvot As Integer
        Dim strPozicijaKvot As String

        Dim strWithMember As String
        Dim strFullColumnName As String
        Dim strDateSerial As String

        Dim intPointer As Integer

        Dim strP_D_P As String
        Dim strF As String

        Dim arPomak() As String
        Dim arF() As String

        ' The trimmed copy of MojF is only used as the pattern on the plain-offset path; the W and
        ' Q paths rebuild it from the split pieces.
        mStrPomakTemp = MojF

        arPomak = Split(Pomak, "|")

        If arPomak.Length <= 0 Then
            Return cStrToMember
        End If

        ' Trimming happens after the copy is taken, so the W and Q paths, which split the
        ' untrimmed MojF, keep any outer spaces.
        mStrPomakTemp = LTrim(mStrPomakTemp)
        mStrPomakTemp = RTrim(mStrPomakTemp)

        strWithMember = ""
        strSinglePeriod = ""
        strDoublePeriod = ""
        intTipOsnov = 0
        strDatum = ""
        strPozicijaKvot = ""
        strP_D_P = ""
        strDateSerial = ""
        strFullColumnName = ""

        ' Every member built here is a child path of the parent member's level, written as
        ' LevelUniqueName.[caption].
        strFullColumnName = Me.Parent.Level.UniqueName

        ' In week mode, slot 3 picks the shift. "-1" subtracts 7 days, which lands in the previous
        ' week, and "+0" subtracts nothing. Datepart "ww" then reads the week number of that date.
        If arPomak(0) = "W" Then
            strWithMember = "W"
            strSinglePeriod = "SINGLEW"
            strDoublePeriod = "DOUBLEW"
            intTipOsnov = 3
            strDatum = "ww"
            If arPomak(3) = "-1" Then
                strPozicijaKvot = "7"
                strP_D_P = "0"
            ElseIf arPomak(3) = "+0" Then
                strPozicijaKvot = "0"
                strP_D_P = "0"
            End If
        ElseIf arPomak(0) = "Q" Then
            strWithMember = "Q"
            strSinglePeriod = "SINGLEQ"
            strDoublePeriod = "DOUBLEQ"
            intTipOsnov = 1
            strDatum = "q"
            If arPomak(1) = "-1" Then
                strPozicijaKvot = "0"
                strP_D_P = "3"
            ElseIf arPomak(1) = "+0" Then
                strPozicijaKvot = "0"
                strP_D_P = "0"
            End If
        End If


        If (arPomak(0) = "W") Or (arPomak(0) = "Q") Then

            cStrToMember = "StrToMember("
            intPozicijaKvot = 0
            intPointer = 0
            MojaOsnova = strWithMember
            ' Putting a "|" before every backslash makes each escaped literal its own element that
            ' starts with "\". Such elements are never taken for a token, yet they are still
            ' concatenated back into the Format pattern. For example, "yyyy\W|SINGLEW" splits into
            ' {"yyyy","\W","SINGLEW"}.
            strF = Replace(MojF, "\", "|\")
            arF = Split(strF, "|")
            ' An empty first element appears when MojF starts with "\" or "|". The pointer of -1
            ' then makes token positions count from the first real element.
            If String.IsNullOrEmpty(arF(0)) Then
                intPointer = -1
            End If
            If arF.Length > 0 Then
                For i As Integer = 0 To arF.Length - 1
                    ' Only the first matching token is used, and the match ignores case. When no
                    ' token is found, intPozicijaKvot stays 0 and the leading-token branch below
                    ' is taken.
                    If Not (arF(i).Contains("\")) Then
                        If arF(i).ToUpper = strSinglePeriod Then
                            intPozicijaKvot = i + intPointer
                            ' The quoted "#" or "0#" becomes the Format mask for the Datepart
                            ' number, so week 5 prints as "5" or "05".
                            MojaOsnova = """#"""
                            Exit For
                        ElseIf arF(i).ToUpper = strDoublePeriod Then
                            intPozicijaKvot = i + intPointer
                            MojaOsnova = """0#"""
                            Exit For
                        End If
                    End If
                Next
            End If

            'Period Down Filtering in YQM dimension
            '*************************************
            cStrToMember = "StrToMember("

            ' Four quotes append one quote character, so the result opens a string literal that
            ' the later +"]") closes inside the MDX text.
            cStrToMember = cStrToMember & """"
            cStrToMember = cStrToMember & strFullColumnName
            cStrToMember = cStrToMember & ".["
            cStrToMember = cStrToMember & """"
            cStrToMember = cStrToMember & "+"

            ' Token at the start: the Datepart number comes first and is followed by the date
            ' formatted with the rest of the pattern.
            If intPozicijaKvot = 0 Then
                mStrPomakTemp = ""
                ' 1 - intPointer is the index just after the token in both cases. With no leading
                ' blank the token sits at index 0 and the copy starts at 1; with a leading blank
                ' the token sits at index 1 and the copy starts at 2.
                For i As Integer = 1 - intPointer To arF.Length - 1
                    mStrPomakTemp = mStrPomakTemp & arF(i)
                Next
                strDateSerial = "DateSerial( "
                strDateSerial = strDateSerial & "Year(now())+0, "
                strDateSerial = strDateSerial & "Month(now())-" & strP_D_P & ", "
                strDateSerial = strDateSerial & "Day(now())-" & strPozicijaKvot & ")"
                cStrToMember = cStrToMember & "Format(Datepart(""" & strDatum & ""","
                cStrToMember = cStrToMember & strDateSerial
                cStrToMember = cStrToMember & "), " & MojaOsnova & ") + "
                cStrToMember = cStrToMember & " Format "
                cStrToMember = cStrToMember & "( "
                cStrToMember = cStrToMember & strDateSerial
                cStrToMember = cStrToMember & ", "
                cStrToMember = cStrToMember & """"
                cStrToMember = cStrToMember & mStrPomakTemp
                cStrToMember = cStrToMember & """"
                cStrToMember = cStrToMember & ")"
            ElseIf intPozicijaKvot - intPointer = arF.Length - 1 - If(String.IsNullOrEmpty(arF(arF.Length - 1)), 1, 0) Then
                mStrPomakTemp = ""
                For i As Integer = 0 To arF.Length - 2
                    mStrPomakTemp = mStrPomakTemp & arF(i)
                Next
                strDateSerial = "DateSerial( "
                strDateSerial = strDateSerial & "Year(now())+0, "
                strDateSerial = strDateSerial & "Month(now())-" & strP_D_P & ", "
                strDateSerial = strDateSerial & "Day(now())-" & strPozicijaKvot & ")"
                cStrToMember = cStrToMember & " Format "
                cStrToMember = cStrToMember & "( "
                cStrToMember = cStrToMember & strDateSerial
                cStrToMember = cStrToMember & ", "
                cStrToMember = cStrToMember & """"
                ' Removing the token names keeps them out of the Format mask; the loop above
                ' already stops before the last element.
                mStrPomakTemp = Replace(mStrPomakTemp, strSinglePeriod, "")
                mStrPomakTemp = Replace(mStrPomakTemp, strDoublePeriod, "")
                cStrToMember = cStrToMember & mStrPomakTemp
                cStrToMember = cStrToMember & """"
                cStrToMember = cStrToMember & ")"
                cStrToMember = cStrToMember & "+ Format(Datepart(""" & strDatum & ""","
                cStrToMember = cStrToMember & strDateSerial
                cStrToMember = cStrToMember & "), " & MojaOsnova & ") "

            Else
                ' Token in the middle: MojF is cut around "|TOKEN|". "yyyy|SINGLEQ|MM" gives
                ' {"yyyy","MM"}, so the output is year text, then the quarter number, then month
                ' text.
                Dim intTipOsnovDel As Integer
                Dim intPozicijaKvotDel As Integer
                Dim strPozicijaKvotDel As String
                Dim arDelovi() As String

                intTipOsnovDel = 0
                intPozicijaKvotDel = 0
                strPozicijaKvotDel = strWithMember
                ' This Contains and the Split below match case exactly, while the token search
                ' above ignores case.
                If MojF.Contains("|" & strSinglePeriod & "|") Then
                    arDelovi = Split(MojF, "|" & strSinglePeriod & "|")
                    strPozicijaKvotDel = """#"""
                Else
                    arDelovi = Split(MojF, "|" & strDoublePeriod & "|")
                    strPozicijaKvotDel = """0#"""
                End If
                mStrPomakTemp = ""
                For i As Integer = 0 To arDelovi.Length - 2
                    mStrPomakTemp = mStrPomakTemp & arDelovi(i)
                Next
                strDateSerial = "DateSerial( "
                strDateSerial = strDateSerial & "Year(now())+0, "
                strDateSerial = strDateSerial & "Month(now())-" & strP_D_P & ", "
                strDateSerial = strDateSerial & "Day(now())-" & strPozicijaKvot & ")"
                cStrToMember = cStrToMember & " Format "
                cStrToMember = cStrToMember & "( "
                cStrToMember = cStrToMember & strDateSerial
                cStrToMember = cStrToMember & ", "
                cStrToMember = cStrToMember & """"
                ' Only the pieces before and after the first cut are used; any pieces after a
                ' second cut are left out.
                cStrToMember = cStrToMember & arDelovi(0)
                cStrToMember = cStrToMember & """"
                cStrToMember = cStrToMember & ")"
                cStrToMember = cStrToMember & "+ Format(Datepart(""" & strDatum & ""","
                cStrToMember = cStrToMember & strDateSerial
                cStrToMember = cStrToMember & "), " & MojaOsnova & ") "
                cStrToMember = cStrToMember & "+ Format "
                cStrToMember = cStrToMember & "( "
                cStrToMember = cStrToMember & strDateSerial
                cStrToMember = cStrToMember & ", "
                cStrToMember = cStrToMember & """"
                cStrToMember = cStrToMember & arDelovi(1)
                cStrToMember = cStrToMember & """"
                cStrToMember = cStrToMember & ")"
            End If


            ' Closes the bracketed caption and the StrToMember call that was opened at the start
            ' of the branch.
            cStrToMember = cStrToMember & "+"
            cStrToMember = cStrToMember & """"
            cStrToMember = cStrToMember & "]"
            cStrToMember = cStrToMember & """"
            cStrToMember = cStrToMember & ")"

        Else


            'Actual Period
            '*************************************
            cStrToMember = "StrToMember("

            ' Plain-offset path: slots 0, 2 and 4 of Pomak are appended as text after Year(now()),
            ' Month(now()) and Day(now()), so they must carry their own sign. For example, "-1"
            ' gives Year(now())-1.
            cStrToMember = cStrToMember & """"
            cStrToMember = cStrToMember & strFullColumnName
            cStrToMember = cStrToMember & ".["
            cStrToMember = cStrToMember & """"
            cStrToMember = cStrToMember & "+"

            cStrToMember = cStrToMember & " Format "
            cStrToMember = cStrToMember & "( "

            cStrToMember = cStrToMember & "DateSerial( "
            ' The whole trimmed MojF is the Format pattern here; "|" and token names get no
            ' special treatment on this path.
            cStrToMember = cStrToMember & "Year(now())" & arPomak(0) & ", "
            cStrToMember = cStrToMember & "Month(now())" & arPomak(2) & ", "
            cStrToMember = cStrToMember & "Day(now())" & arPomak(4) & "), "

            cStrToMember = cStrToMember & """"
            cStrToMember = cStrToMember & mStrPomakTemp
            cStrToMember = cStrToMember & """"
            cStrToMember = cStrToMember & ")"

            cStrToMember = cStrToMember & "+"
            cStrToMember = cStrToMember & """"
            cStrToMember = cStrToMember & "]"
            cStrToMember = cStrToMember & """"
            cStrToMember = cStrToMember & ")"

        End If

        Return cStrToMember


    End Function

    ''' <summary>
    ''' Same kind of expression as DajYMD, built from Me.MojPomak and the format DateFormat. The member is
    ''' anchored at a level derived from the parent member's path, and half-year tokens are
    ''' supported on the offset path. Returns "" when the parent's level cannot be read.
    ''' </summary>
    Private Function DajYMD_1(ByVal DateFormat As String) As String

        Dim s1 As String

        Dim strWithMember As String

        Dim strSinglePeriod As String
        Dim strDoublePeriod As String

        Dim cStrToMember As String = ""

        Dim THISCubeP As Member
        Dim strLevelUniqueNameParent As String

        Dim intTipOsnov As Integer
        Dim strDatum As String

        Dim intPozicijaKvot As Integer
        Dim strPozicijaKvot As String

        Dim intPointer As Integer
        Dim MojaOsnova As String

        Dim strDateSerial As String
        Dim strP_D_P As String

        Dim strF As String
        Dim strFMarked As String

        Dim arPomak() As String
        Dim arF() As String

        Dim intPomak As Integer
        Dim Datum As String

        '/// Specialno za Q i W prudvan prikaz ako pred vrednost stoi " # " togash ja zema vistinskata
        '/// vrednost
        Dim ZemiByUser As Boolean
        Dim blnSearch As Boolean

        Datum = DateFormat
        ' The parent's member object supplies both the anchor path and the hierarchy name used
        ' further down.
        THISCubeP = Me.Parent.Cube.FromUniqueNameParent(Me.Parent.UniqueName)
        ' Any exception while reading the level name ends the function with "" through ExitPoint.
        Try
            strLevelUniqueNameParent = THISCubeP.LevelUniqueName
        Catch ex As Exception
            s1 = ""
            GoTo ExitPoint
        End Try

        ZemiByUser = False
        ' Slot meanings match DajYMD: W or Q in slot 0, or year, month and day offsets in slots 0,
        ' 2 and 4.
        arPomak = Split(Me.MojPomak, "|")
        If arPomak.Length <= 0 Then
            s1 = ""
            GoTo ExitPoint
        End If

        Datum = LTrim(Datum)
        Datum = RTrim(Datum)
        intPomak = 0

        '/// Specialno za Q i W prudvan prikaz ako pred vrednost stoi " # " togash ja zema vistinskata
        '/// vrednost
        If Datum.StartsWith("#") Then
            ZemiByUser = True
            Datum = Datum.Replace("#", "")
            blnSearch = True

            For i As Integer = 0 To Datum.Length - 1
                If Datum(i) <> "@" Then
                    intPomak = i
                    Exit For
                End If
            Next

            Datum = Datum.Substring(intPomak, Datum.Length - intPomak)

        End If

        Dim strStrartUniqueName As String
        Dim strStrartLevelUniqueName As String

        ' When the member's unique name already starts with the parent level's name, the level
        ' name is kept as the anchor.
        strStrartUniqueName = THISCubeP.UniqueName
        strStrartLevelUniqueName = Me.Parent.Level.UniqueName

        If strStrartUniqueName.StartsWith(strStrartLevelUniqueName) Then
        Else

            'Ja zema dimencijata od UniqueNameOnHierarhyLevel ja oseka so 1 kako string za da go dobie Hirahy.[CODE] bez leverot
            Dim strLevelPath As String
            ' For example, with hierarchy "[D].[H]" and member "[D].[H].[2020].[Q1]", the
            ' hierarchy prefix is removed to give "[2020].[Q1]". Splitting on "]." then gives
            ' {"[2020","[Q1]"}.
            strLevelPath = strStrartUniqueName
            strLevelPath = strStrartUniqueName.Replace(THISCubeP.HierarchyUniqueName & ".", "")
            Dim arr() As String
            arr = Split(strLevelPath, "].")
            ' The rebuild only happens when "#" was given. Each piece gets its "]" back, so
            ' intPomak 1 in the example above gives "[D].[H].[2020]" as the anchor.
            If arr.Length >= intPomak AndAlso ZemiByUser Then

                strLevelPath = THISCubeP.HierarchyUniqueName
                For i As Integer = 0 To intPomak - 1
                    strLevelPath = strLevelPath & "." & arr(i) & "]"
                Next
                strStrartLevelUniqueName = strLevelPath
            End If

        End If


        strWithMember = ""
        strSinglePeriod = ""
        strDoublePeriod = ""
        intTipOsnov = 0
        strDatum = ""
        strPozicijaKvot = ""
        strP_D_P = ""
        strDateSerial = ""

        ' Week and quarter settings are chosen exactly as in DajYMD: the same slots, shifts and
        ' Datepart codes.
        If arPomak(0) = "W" Then
            strWithMember = "W"
            strSinglePeriod = "SINGLEW"
            strDoublePeriod = "DOUBLEW"
            intTipOsnov = 3
            strDatum = "ww"
            If arPomak(3) = "-1" Then
                strPozicijaKvot = "7"
                strP_D_P = "0"
            ElseIf arPomak(3) = "+0" Then
                strPozicijaKvot = "0"
                strP_D_P = "0"
            End If
        ElseIf arPomak(0) = "Q" Then
            strWithMember = "Q"
            strSinglePeriod = "SINGLEQ"
            strDoublePeriod = "DOUBLEQ"
            intTipOsnov = 1
            strDatum = "q"
            If arPomak(1) = "-1" Then
                strPozicijaKvot = "0"
                strP_D_P = "3"
            ElseIf arPomak(1) = "+0" Then
                strPozicijaKvot = "0"
                strP_D_P = "0"
            End If
        End If


        If (arPomak(0) = "W") Or (arPomak(0) = "Q") Then

            cStrToMember = "StrToMember("
            intPozicijaKvot = 0
            intPointer = 0
            MojaOsnova = strWithMember
            strF = Datum

            '/// Specialno za Q i W prudvan prikaz
            If strF(strF.Length - 1) = "|" Then
                strF = strF.Substring(0, strF.Length - 1)
            End If
            If strF(0) = "|" Then
                strF = strF.Substring(1, strF.Length - 1)
            End If

            ' As in DajYMD, each backslash starts its own piece so that escaped literals are never
            ' read as tokens.
            strFMarked = Replace(strF, "\", "|\")
            arF = Split(strFMarked, "|")

            If String.IsNullOrEmpty(arF(0)) Then
                intPointer = -1
            End If

            ' Because of this step, the last-position test below is Length - 1.
            If String.IsNullOrEmpty(arF(arF.Length - 1)) Then
                intPointer = intPointer + 1
            End If


            If arF.Length > 0 Then
                For i As Integer = 0 To arF.Length - 1
                    If Not (arF(i).Contains("\")) Then
                        If arF(i).ToUpper = strSinglePeriod Then
                            intPozicijaKvot = i + intPointer
                            MojaOsnova = """#"""
                            Exit For
                        ElseIf arF(i).ToUpper = strDoublePeriod Then
                            intPozicijaKvot = i + intPointer
                            MojaOsnova = """0#"""
                            Exit For
                        End If
                    End If
                Next
            End If

            'Period Down Filtering in YQM dimension
            '*************************************
            cStrToMember = "StrToMember("

            cStrToMember = cStrToMember & """"
            cStrToMember = cStrToMember & strStrartLevelUniqueName
            cStrToMember = cStrToMember & ".["
            cStrToMember = cStrToMember & """"
            ' The line breaks only spread the MDX text over lines; they do not change the
            ' expression.
            cStrToMember = cStrToMember & vbCrLf
            cStrToMember = cStrToMember & "+"
            ' Token first, or no token found: the Datepart number leads, and the pieces after
            ' index 1 - intPointer form the date pattern.
            If intPozicijaKvot = 0 Then
                Datum = ""
                For i As Integer = 1 - intPointer To arF.Length - 1
                    Datum = Datum & arF(i)
                Next

                strDateSerial = "DateSerial( "
                strDateSerial = strDateSerial & "Year(now())+0, "
                strDateSerial = strDateSerial & "Month(now())-" & strP_D_P & ", "
                strDateSerial = strDateSerial & "Day(now())-" & strPozicijaKvot & ")"

                cStrToMember = cStrToMember & "Format(Datepart(""" & strDatum & ""","
                cStrToMember = cStrToMember & strDateSerial
                cStrToMember = cStrToMember & "), " & MojaOsnova & ")"
                cStrToMember = cStrToMember & vbCrLf
                cStrToMember = cStrToMember & "+ "
                cStrToMember = cStrToMember & " Format "
                cStrToMember = cStrToMember & "( "
                cStrToMember = cStrToMember & strDateSerial
                cStrToMember = cStrToMember & ", "
                cStrToMember = cStrToMember & """"
                cStrToMember = cStrToMember & Datum
                cStrToMember = cStrToMember & """"
                cStrToMember = cStrToMember & ")"

            ElseIf intPozicijaKvot = arF.Length - 1 Then
                Datum = ""
                For i As Integer = 0 To arF.Length - 2
                    Datum = Datum & arF(i)
                Next

                strDateSerial = "DateSerial( "
                strDateSerial = strDateSerial & "Year(now())+0, "
                strDateSerial = strDateSerial & "Month(now())-" & strP_D_P & ", "
                strDateSerial = strDateSerial & "Day(now())-" & strPozicijaKvot & ")"

                cStrToMember = cStrToMember & " Format "
                cStrToMember = cStrToMember & "( "
                cStrToMember = cStrToMember & strDateSerial
                cStrToMember = cStrToMember & ", "
                cStrToMember = cStrToMember & """"
                Datum = Replace(Datum, strSinglePeriod, "")
                Datum = Replace(Datum, strDoublePeriod, "")
                cStrToMember = cStrToMember & Datum
                cStrToMember = cStrToMember & """"
                cStrToMember = cStrToMember & ")"
                cStrToMember = cStrToMember & vbCrLf
                cStrToMember = cStrToMember & "+ Format(Datepart(""" & strDatum & ""","
                cStrToMember = cStrToMember & strDateSerial
                cStrToMember = cStrToMember & "), " & MojaOsnova & ") "

            Else

                Dim intTipOsnovDel As Integer
                Dim intPozicijaKvotDel As Integer
                Dim strPozicijaKvotDel As String
                Dim arDelovi() As String

                intTipOsnovDel = 0
                intPozicijaKvotDel = 0

                strPozicijaKvotDel = strWithMember

                ' The middle case cuts the trimmed Datum, which still has its outer "|" and has no
                ' backslash marks added, around the first "|TOKEN|". The pieces before and after
                ' the cut become two Format calls around the Datepart number.
                If Datum.Contains("|" & strSinglePeriod & "|") Then
                    arDelovi = Split(Datum, "|" & strSinglePeriod & "|")
                    strPozicijaKvotDel = """#"""
                Else
                    arDelovi = Split(Datum, "|" & strDoublePeriod & "|")
                    strPozicijaKvotDel = """0#"""
                End If

                Datum = ""
                For i As Integer = 0 To arDelovi.Length - 2
                    Datum = Datum & arDelovi(i)
                Next

                strDateSerial = "DateSerial( "
                strDateSerial = strDateSerial & "Year(now())+0, "
                strDateSerial = strDateSerial & "Month(now())-" & strP_D_P & ", "
                strDateSerial = strDateSerial & "Day(now())-" & strPozicijaKvot & ")"

                cStrToMember = cStrToMember & " Format "
                cStrToMember = cStrToMember & "( "
                cStrToMember = cStrToMember & strDateSerial
                cStrToMember = cStrToMember & ", "
                cStrToMember = cStrToMember & """"
                cStrToMember = cStrToMember & arDelovi(0)
                cStrToMember = cStrToMember & """"
                cStrToMember = cStrToMember & ")"
                cStrToMember = cStrToMember & vbCrLf
                cStrToMember = cStrToMember & "+ Format(Datepart(""" & strDatum & ""","
                cStrToMember = cStrToMember & strDateSerial
                cStrToMember = cStrToMember & "), " & MojaOsnova & ") "
                cStrToMember = cStrToMember & vbCrLf
                cStrToMember = cStrToMember & "+ Format "
                cStrToMember = cStrToMember & "( "
                cStrToMember = cStrToMember & strDateSerial
                cStrToMember = cStrToMember & ", "
                cStrToMember = cStrToMember & """"
                cStrToMember = cStrToMember & arDelovi(1)
                cStrToMember = cStrToMember & """"
                cStrToMember = cStrToMember & ")"

            End If

            ' Closes the caption string and the StrToMember call.
            cStrToMember = cStrToMember & "+"
            cStrToMember = cStrToMember & """"
            cStrToMember = cStrToMember & "]"
            cStrToMember = cStrToMember & """"
            cStrToMember = cStrToMember & ")"


        Else

            Dim SINGLEQ As String = ""
            Dim DatepartFormatPrefix As String = "+ Format ( Datepart("
            Dim DatepartFormatSeparator As String = """)+ Format ( Datepart("
            Dim HalfYearFormatPrefix As String = "+ Format(1+ABS(Datepart("

            Dim DigitFormat = ""

            ' Offsets are applied exactly as on the plain path, but this DateSerial text is only
            ' spliced into Datepart templates.
            strDateSerial = "DateSerial( "
            strDateSerial = strDateSerial & "Year(now())" & arPomak(0) & ", "
            strDateSerial = strDateSerial & "Month(now())" & arPomak(2) & ", "
            ' The extra closing parenthesis also closes the Datepart( opened by
            ' DatepartFormatPrefix and HalfYearFormatPrefix, so this string only fits inside
            ' those two templates.
            strDateSerial = strDateSerial & "Day(now())" & arPomak(4) & "))"

            ' Any of the six token names anywhere in Datum sends the whole pattern through the
            ' piece-by-piece builder; the check matches case exactly.
            If Datum.Contains("SINGLEW") Or Datum.Contains("DOUBLEW") Or _
                    Datum.Contains("SINGLEH") Or Datum.Contains("DOUBLEH") Or Datum.Contains("SINGLEQ") Or Datum.Contains("DOUBLEQ") Then

                Dim ArrayOfPeriodsFiltration() As String = Split(Datum, "|")

                ' A token without any "|" leaves only one piece, so nothing is built and the
                ' function returns "".
                If ArrayOfPeriodsFiltration.Length > 1 Then

                    cStrToMember = "StrToMember("
                    cStrToMember = cStrToMember & """"
                    cStrToMember = cStrToMember & strStrartLevelUniqueName
                    cStrToMember = cStrToMember & ".["
                    cStrToMember = cStrToMember & """"

                    ' Every piece is appended after a "+". The first matching token name inside a
                    ' piece decides its kind, checked in the order W, Q, H; a piece without a
                    ' token is formatted as a date pattern.
                    For i As Integer = 0 To ArrayOfPeriodsFiltration.Length - 1

                        If i = 0 Then
                            SINGLEQ = DatepartFormatPrefix
                        Else
                            SINGLEQ = DatepartFormatPrefix
                        End If

                        ' Week pieces use Datepart "ww" and quarter pieces use "q". The text
                        ' before a token inside the same piece is dropped, so a token piece
                        ' contributes only the number.
                        If ArrayOfPeriodsFiltration(i).Contains("SINGLEW") Then
                            DigitFormat = """#"""
                            cStrToMember = cStrToMember & vbCrLf
                            cStrToMember = cStrToMember & SINGLEQ & """ww""," & strDateSerial & "," & DigitFormat & ")"
                        ElseIf ArrayOfPeriodsFiltration(i).Contains("DOUBLEW") Then
                            DigitFormat = """0#"""
                            cStrToMember = cStrToMember & vbCrLf
                            cStrToMember = cStrToMember & SINGLEQ & """ww""," & strDateSerial & "," & DigitFormat & ")"
                        ElseIf ArrayOfPeriodsFiltration(i).Contains("SINGLEQ") Then
                            DigitFormat = """#"""
                            cStrToMember = cStrToMember & vbCrLf
                            cStrToMember = cStrToMember & SINGLEQ & """q""," & strDateSerial & "," & DigitFormat & ")"
                        ElseIf ArrayOfPeriodsFiltration(i).Contains("DOUBLEQ") Then
                            DigitFormat = """0#"""
                            cStrToMember = cStrToMember & vbCrLf
                            cStrToMember = cStrToMember & SINGLEQ & """q""," & strDateSerial & "," & DigitFormat & ")"
                        ElseIf ArrayOfPeriodsFiltration(i).Contains("SINGLEH") Then
                            DigitFormat = """#"""
                            cStrToMember = cStrToMember & vbCrLf
                            cStrToMember = cStrToMember & HalfYearFormatPrefix & """q""," & strDateSerial & ">2)," & DigitFormat & ")"
                        ElseIf ArrayOfPeriodsFiltration(i).Contains("DOUBLEH") Then
                            DigitFormat = """0#"""
                            cStrToMember = cStrToMember & vbCrLf
                            cStrToMember = cStrToMember & HalfYearFormatPrefix & """q""," & strDateSerial & ">2)," & DigitFormat & ")"
                        Else
                            cStrToMember = cStrToMember & vbCrLf
                            cStrToMember = cStrToMember & "+"
                            cStrToMember = cStrToMember & " Format "
                            cStrToMember = cStrToMember & "( "
                            cStrToMember = cStrToMember & "DateSerial( "
                            cStrToMember = cStrToMember & "Year(now())" & arPomak(0) & ", "
                            cStrToMember = cStrToMember & "Month(now())" & arPomak(2) & ", "
                            cStrToMember = cStrToMember & "Day(now())" & arPomak(4) & "), "
                            cStrToMember = cStrToMember & """"
                            cStrToMember = cStrToMember & ArrayOfPeriodsFiltration(i)
                            cStrToMember = cStrToMember & """"
                            cStrToMember = cStrToMember & ")"
                        End If

                    Next

                    ' Appended only when at least two pieces were built, so the "" result for a
                    ' single piece stays empty.
                    cStrToMember = cStrToMember & "+"
                    cStrToMember = cStrToMember & """"
                    cStrToMember = cStrToMember & "]"
                    cStrToMember = cStrToMember & """"
                    cStrToMember = cStrToMember & ")"

                End If

            Else

                'Actual Period
                '*************************************
                cStrToMember = "StrToMember("
                ' With no tokens, the whole Datum becomes one Format pattern under the chosen
                ' anchor, as on DajYMD's plain path.
                cStrToMember = cStrToMember & """"
                cStrToMember = cStrToMember & strStrartLevelUniqueName
                cStrToMember = cStrToMember & ".["
                cStrToMember = cStrToMember & """"
                cStrToMember = cStrToMember & "+"

                cStrToMember = cStrToMember & " Format "
                cStrToMember = cStrToMember & "( "

                cStrToMember = cStrToMember & "DateSerial( "
                cStrToMember = cStrToMember & "Year(now())" & arPomak(0) & ", "
                cStrToMember = cStrToMember & "Month(now())" & arPomak(2) & ", "
                cStrToMember = cStrToMember & "Day(now())" & arPomak(4) & "), "

                cStrToMember = cStrToMember & """"
                cStrToMember = cStrToMember & Datum
                cStrToMember = cStrToMember & """"
                cStrToMember = cStrToMember & ")"

                cStrToMember = cStrToMember & "+"
                cStrToMember = cStrToMember & """"
                cStrToMember = cStrToMember & "]"
                cStrToMember = cStrToMember & """"
                cStrToMember = cStrToMember & ")"

            End If

        End If

        ' Every path that builds an expression reaches this line; the early exits jump straight to
        ' ExitPoint with s1 already set to "".
        s1 = cStrToMember

ExitPoint:
        Return s1

    End Function

End Class
