' Expands brace placeholders in a text into values taken from the selected cube, using the first
' entry of FilterMembersColection as the source member. "{cp}" becomes that member's caption, held
' in the CP0 field. Tokens starting "pp", "np", "ap", "pya" and "nya", optionally followed by one
' or two comma-separated numbers, are passed to the cube's FromUniqueTimeMemberLag with a mode
' code and up to two arguments. Numbered results are cached in the PlaceHolders collection under
' the token text, and CP0 persists too, so later calls reuse earlier lookups. Any exception stops
' processing and returns the text as replaced so far.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports System.Windows.Forms


Namespace Connectors.MSOlap80.AdomdInterop.QueryContext
Partial Public Class QueryTableResult
    Inherits QueryResult
    Implements ITableResult
#Region "Private Members and Properties"
#Region "Private Constants"
#End Region
#Region "Private Enumerations"
#End Region
#Region "Private Structures"
#End Region

#End Region

    ''' <summary>
    ''' The text is split on "{" and each piece is scanned one character at a time for the first
    ''' recognised token. A match replaces every occurrence of that token in the running result, and
    ''' Exit For then moves on to the next piece, so each piece handles at most one token. Input
    ''' that cannot hold a token is returned unchanged.
    ''' </summary>
    Private Function ReplacePlaceHolders(ByVal TM As String) As String
        Dim TimeString As String = ""
        Dim TimeSplit() As String
        Dim TimeSubSplit() As String
        ' Every Replace works on TimeResult rather than TM, so earlier replacements are kept; this
        ' partly replaced text is also what the catch returns.
        Dim TimeResult As String = TM
        Dim MyTimeLevel1 As String = ""
        Dim specStringComplete As Boolean = False
        Dim specStringStart As Boolean = True
        Dim specStringFull As String = "0"
        Dim specStringLenght As Integer = 0
        Dim MyTime As String = ""
        Dim MP1 As String = ""
        Dim MP2 As String = ""
        ' MPS, MP1 and MP2 carry the mode code and the arguments into FromUniqueTimeMemberLag;
        ' each branch sets them just before its call.
        Dim MPS As String = "PP"

        ' The shortest tokens, such as "{cp}" or "{pp}", are four characters long, so anything
        ' shorter cannot contain one.
        If TM.Length < 4 Then
            Return TM
        ElseIf TM.Contains("{") = False OrElse TM.Contains("}") = False Then
            Return TM
        Else
            Try
                ' Element 0 is the text before the first brace and is never scanned. For example,
                ' "Sales {pp3} vs {np}" splits into "Sales ", "pp3} vs " and "np}", and the loop
                ' starts at index 1.
                TimeSplit = Split(TM, "{")
                TimeString = TimeSplit(1)
                TimeSubSplit = Split(TimeString, "-{")
                ' Each piece runs to the next "{" or to the end of the string, so it includes
                ' ordinary text after the closing brace.
                For Idx1 As Integer = 1 To TimeSplit.Length - 1
                    TimeString = TimeSplit(Idx1)
                    ' The scan is not anchored to the start of the piece: a pattern anywhere in
                    ' it, including after its "}", triggers a replacement. The look-ahead reads
                    ' Idx2+1 to Idx2+3, so a piece ending in c, p, n or a with no earlier match
                    ' throws. For example, "{x} stop" gives the piece "x} stop"; at the final "p"
                    ' the read of index 7 fails, and the catch returns TM unchanged.
                    For Idx2 As Integer = 0 To TimeString.Length - 1
                        If TimeString(Idx2) = "c" Then

                            If TimeString(Idx2 + 1) = "p" AndAlso TimeString(Idx2 + 2) = "}" Then
                                ' The caption is fetched only while CP0 is empty. Because CP0 is a
                                ' class member, later calls keep the first caption found.
                                If CP0 = "" Then CP0 = DirectCast(mvarSelectedCube.MemberFromUniqueName(FilterMembersColection(0)), BaseOlapElement).Caption
                                ' Replace swaps every "{cp}" in the text at once, so any later
                                ' "{cp}" piece finds nothing left to replace.
                                TimeResult = Replace(TimeResult, "{cp}", CP0)
                                ' Exit For leaves only the Idx2 loop; the Idx1 loop carries on
                                ' with the next piece.
                                Exit For
                            End If

                        ElseIf TimeString(Idx2) = "p" Then

                            ' The bare "{pp}" form clears both arguments and is not cached in
                            ' PlaceHolders, so every "{pp}" piece calls the cube again, even
                            ' though the first Replace has already removed all of them.
                            If TimeString(Idx2 + 1) = "p" AndAlso TimeString(Idx2 + 2) = "}" Then
                                MPS = "PP"
                                MP1 = ""
                                MP2 = ""
                                TimeResult = Replace(TimeResult, "{pp}", mvarSelectedCube.FromUniqueTimeMemberLag(FilterMembersColection(0), 0, Nothing, MP1, MP2, MPS))
                                Exit For
                            End If

                            ' Only the character right after "pp" must be a digit; everything
                            ' after it up to the next "}" is copied as the argument text,
                            ' including commas.
                            If TimeString(Idx2 + 1) = "p" AndAlso (TimeString(Idx2 + 2) = "1" Or TimeString(Idx2 + 2) = "2" Or TimeString(Idx2 + 2) = "3" _
                  Or TimeString(Idx2 + 2) = "4" Or TimeString(Idx2 + 2) = "5" Or TimeString(Idx2 + 2) = "6" _
                  Or TimeString(Idx2 + 2) = "7" Or TimeString(Idx2 + 2) = "8" Or TimeString(Idx2 + 2) = "9" Or TimeString(Idx2 + 2) = "0") Then
                                ' The collection starts at offset 2, the first digit. For "pp3,5}"
                                ' the loop gathers "3,5" and stops with specStringLenght at 5 on
                                ' the "}". If the piece has no "}", the index runs past the end
                                ' and the catch ends processing.
                                specStringLenght = 2
                                specStringFull = ""
                                Do Until TimeString(Idx2 + specStringLenght) = "}"
                                    specStringFull = specStringFull & TimeString(Idx2 + specStringLenght)
                                    specStringLenght = specStringLenght + 1
                                Loop


                                ' A comma separates two arguments: "3,5" gives MP1 "3", MP2 "5"
                                ' and mode "PPX", while "3" gives MP1 "3" and mode "PP". Any value
                                ' after the second is ignored.
                                Dim MP() As String = Split(specStringFull, ",")
                                If MP.Length > 1 Then
                                    MPS = "PPX"
                                    MP1 = MP(0)
                                    MP2 = MP(1)
                                ElseIf MP.Length = 1 Then
                                    MPS = "PP"
                                    MP1 = MP(0)
                                ElseIf MP.Length = 0 Then
                                    Return TimeResult
                                End If

                                If TimeString(Idx2 + specStringLenght) = "}" Then
                                    ' PlaceHolders is keyed by the rebuilt token text, for example
                                    ' "{pp3,5}", which matches the original because the argument
                                    ' text was copied as it stands. Add takes the item first and
                                    ' the key second. The cube is queried only when the key is
                                    ' absent, and entries outlive this call.
                                    If PlaceHolders.Contains("{pp" & specStringFull & "}") Then
                                        MyTime = PlaceHolders.Item("{pp" & specStringFull & "}")
                                    Else
                                        MyTime = mvarSelectedCube.FromUniqueTimeMemberLag(FilterMembersColection(0), 0, Nothing, MP1, MP2, MPS)
                                        PlaceHolders.Add(MyTime, "{pp" & specStringFull & "}")
                                    End If
                                    ' Every occurrence of the exact token is replaced. The same
                                    ' numbers written differently, such as "{pp3, 5}", form a
                                    ' separate key and a separate lookup.
                                    TimeResult = Replace(TimeResult, "{pp" & specStringFull & "}", MyTime)
                                    Exit For
                                End If

                            End If


                            ' A "pya" prefix followed by a digit puts the arguments at offset 3.
                            ' For example, "pya1}" gives MP1 "1" and mode "PY", and "pya1,2}"
                            ' gives mode "PYX". The result is cached under "{pya…}".
                            If TimeString(Idx2 + 1) = "y" AndAlso TimeString(Idx2 + 2) = "a" AndAlso (TimeString(Idx2 + 3) = "1" Or TimeString(Idx2 + 3) = "2" Or TimeString(Idx2 + 3) = "3" _
                   Or TimeString(Idx2 + 3) = "4" Or TimeString(Idx2 + 3) = "5" Or TimeString(Idx2 + 3) = "6" _
                   Or TimeString(Idx2 + 3) = "7" Or TimeString(Idx2 + 3) = "8" Or TimeString(Idx2 + 3) = "9" Or TimeString(Idx2 + 3) = "0") Then

                                ' Same collection as the "pp" form, but it starts after the
                                ' three-letter prefix. For "pya12}" it gathers "12" and stops at
                                ' offset 5.
                                specStringLenght = 3
                                specStringFull = ""
                                Do Until TimeString(Idx2 + specStringLenght) = "}"
                                    specStringFull = specStringFull & TimeString(Idx2 + specStringLenght)
                                    specStringLenght = specStringLenght + 1
                                Loop


                                Dim MT() As String = Split(specStringFull, ",")
                                If MT.Length > 1 Then
                                    MPS = "PYX"
                                    MP1 = MT(0)
                                    MP2 = MT(1)
                                ElseIf MT.Length = 1 Then
                                    MPS = "PY"
                                    MP1 = MT(0)
                                ElseIf MT.Length = 0 Then
                                    Return TimeResult
                                End If

                                If TimeString(Idx2 + specStringLenght) = "}" Then
                                    If PlaceHolders.Contains("{pya" & specStringFull & "}") Then
                                        MyTime = PlaceHolders.Item("{pya" & specStringFull & "}")
                                    Else
                                        ' "{pya…}" shares its arguments with the "pp" form but
                                        ' passes a "PY" or "PYX" mode to the same cube call.
                                        MyTime = mvarSelectedCube.FromUniqueTimeMemberLag(FilterMembersColection(0), 0, Nothing, MP1, MP2, MPS)
                                        PlaceHolders.Add(MyTime, "{pya" & specStringFull & "}")
                                    End If
                                    TimeResult = Replace(TimeResult, "{pya" & specStringFull & "}", MyTime)
                                    Exit For
                                End If

                            End If

                        ElseIf TimeString(Idx2) = "n" Then

                            ' "{np}" mirrors the bare "{pp}" case with mode "NP": it is uncached
                            ' and recomputed for each piece it heads.
                            If TimeString(Idx2 + 1) = "p" AndAlso TimeString(Idx2 + 2) = "}" Then
                                MPS = "NP"
                                MP1 = ""
                                MP2 = ""
                                TimeResult = Replace(TimeResult, "{np}", mvarSelectedCube.FromUniqueTimeMemberLag(FilterMembersColection(0), 0, Nothing, MP1, MP2, MPS))
                                Exit For
                            End If

                            ' "{npN}" and "{npN,M}" are handled like their "pp" counterparts, with
                            ' modes "NP" and "NPX" and the cache key "{np…}".
                            If TimeString(Idx2 + 1) = "p" AndAlso (TimeString(Idx2 + 2) = "1" Or TimeString(Idx2 + 2) = "2" Or TimeString(Idx2 + 2) = "3" _
                  Or TimeString(Idx2 + 2) = "4" Or TimeString(Idx2 + 2) = "5" Or TimeString(Idx2 + 2) = "6" _
                  Or TimeString(Idx2 + 2) = "7" Or TimeString(Idx2 + 2) = "8" Or TimeString(Idx2 + 2) = "9" Or TimeString(Idx2 + 2) = "0") Then

                                ' Argument collection starts right after "np", at offset 2.
                                specStringLenght = 2
                                specStringFull = ""
                                Do Until TimeString(Idx2 + specStringLenght) = "}"
                                    specStringFull = specStringFull & TimeString(Idx2 + specStringLenght)
                                    specStringLenght = specStringLenght + 1
                                Loop
                                Dim MN() As String = Split(specStringFull, ",")
                                If MN.Length > 1 Then
                                    MPS = "NPX"
                                    MP1 = MN(0)
                                    MP2 = MN(1)
                                ElseIf MN.Length = 1 Then
                                    MPS = "NP"
                                    MP1 = MN(0)
                                ElseIf MN.Length = 0 Then
                                    Return TimeResult
                                End If

                                If TimeString(Idx2 + specStringLenght) = "}" Then
                                    If PlaceHolders.Contains("{np" & specStringFull & "}") Then
                                        MyTime = PlaceHolders.Item("{np" & specStringFull & "}")
                                    Else
                                        MyTime = mvarSelectedCube.FromUniqueTimeMemberLag(FilterMembersColection(0), 0, Nothing, MP1, MP2, MPS)
                                        PlaceHolders.Add(MyTime, "{np" & specStringFull & "}")
                                    End If
                                    TimeResult = Replace(TimeResult, "{np" & specStringFull & "}", MyTime)
                                    Exit For
                                End If

                            End If

                            ' "{nyaN}" and "{nyaN,M}" use modes "NY" and "NYX" and are cached
                            ' under "{nya…}".
                            If TimeString(Idx2 + 1) = "y" AndAlso TimeString(Idx2 + 2) = "a" AndAlso (TimeString(Idx2 + 3) = "1" Or TimeString(Idx2 + 3) = "2" Or TimeString(Idx2 + 3) = "3" _
                   Or TimeString(Idx2 + 3) = "4" Or TimeString(Idx2 + 3) = "5" Or TimeString(Idx2 + 3) = "6" _
                   Or TimeString(Idx2 + 3) = "7" Or TimeString(Idx2 + 3) = "8" Or TimeString(Idx2 + 3) = "9" Or TimeString(Idx2 + 3) = "0") Then

                                ' The three-letter "nya" prefix puts the first digit at offset 3.
                                specStringLenght = 3
                                specStringFull = ""
                                Do Until TimeString(Idx2 + specStringLenght) = "}"
                                    specStringFull = specStringFull & TimeString(Idx2 + specStringLenght)
                                    specStringLenght = specStringLenght + 1
                                Loop
                                Dim NY() As String = Split(specStringFull, ",")
                                If NY.Length > 1 Then
                                    MPS = "NYX"
                                    MP1 = NY(0)
                                    MP2 = NY(1)
                                ElseIf NY.Length = 1 Then
                                    MPS = "NY"
                                    MP1 = NY(0)
                                ElseIf NY.Length = 0 Then
                                    Return TimeResult
                                End If

                                If TimeString(Idx2 + specStringLenght) = "}" Then
                                    If PlaceHolders.Contains("{nya" & specStringFull & "}") Then
                                        MyTime = PlaceHolders.Item("{nya" & specStringFull & "}")
                                    Else
                                        MyTime = mvarSelectedCube.FromUniqueTimeMemberLag(FilterMembersColection(0), 0, Nothing, MP1, MP2, MPS)
                                        PlaceHolders.Add(MyTime, "{nya" & specStringFull & "}")
                                    End If
                                    TimeResult = Replace(TimeResult, "{nya" & specStringFull & "}", MyTime)
                                    Exit For
                                End If

                            End If

                        ElseIf TimeString(Idx2) = "a" Then

                            ' "{ap}" mirrors the other bare forms with mode "AP"; it is neither
                            ' cached nor given arguments.
                            If TimeString(Idx2 + 1) = "p" AndAlso TimeString(Idx2 + 2) = "}" Then
                                MPS = "AP"
                                MP1 = ""
                                MP2 = ""
                                TimeResult = Replace(TimeResult, "{ap}", mvarSelectedCube.FromUniqueTimeMemberLag(FilterMembersColection(0), 0, Nothing, MP1, MP2, MPS))
                                Exit For
                            End If

                            ' "{apN}" and "{apN,M}" use modes "AP" and "APX" and are cached under
                            ' "{ap…}".
                            If TimeString(Idx2 + 1) = "p" AndAlso (TimeString(Idx2 + 2) = "1" Or TimeString(Idx2 + 2) = "2" Or TimeString(Idx2 + 2) = "3" _
                  Or TimeString(Idx2 + 2) = "4" Or TimeString(Idx2 + 2) = "5" Or TimeString(Idx2 + 2) = "6" _
                  Or TimeString(Idx2 + 2) = "7" Or TimeString(Idx2 + 2) = "8" Or TimeString(Idx2 + 2) = "9" Or TimeString(Idx2 + 2) = "0") Then

                                ' As with the other two-letter prefixes, digits start at offset 2.
                                specStringLenght = 2
                                specStringFull = ""
                                Do Until TimeString(Idx2 + specStringLenght) = "}"
                                    specStringFull = specStringFull & TimeString(Idx2 + specStringLenght)
                                    specStringLenght = specStringLenght + 1
                                Loop
                                Dim MA() As String = Split(specStringFull, ",")
                                If MA.Length > 1 Then
                                    MPS = "APX"
                                    MP1 = MA(0)
                                    MP2 = MA(1)
                                ElseIf MA.Length = 1 Then
                                    MPS = "AP"
                                    MP1 = MA(0)
                                ElseIf MA.Length = 0 Then
                                    Return TimeResult
                                End If

                                If TimeString(Idx2 + specStringLenght) = "}" Then
                                    If PlaceHolders.Contains("{ap" & specStringFull & "}") Then
                                        MyTime = PlaceHolders.Item("{ap" & specStringFull & "}")
                                    Else
                                        MyTime = mvarSelectedCube.FromUniqueTimeMemberLag(FilterMembersColection(0), 0, Nothing, MP1, MP2, MPS)
                                        PlaceHolders.Add(MyTime, "{ap" & specStringFull & "}")
                                    End If
                                    TimeResult = Replace(TimeResult, "{ap" & specStringFull & "}", MyTime)
                                    Exit For
                                End If

                            End If

                            If TimeString(Idx2 + 1) = "y" AndAlso TimeString(Idx2 + 2) = "a" AndAlso (TimeString(Idx2 + 3) = "1" Or TimeString(Idx2 + 3) = "2" Or TimeString(Idx2 + 3) = "3" _
                   Or TimeString(Idx2 + 3) = "4" Or TimeString(Idx2 + 3) = "5" Or TimeString(Idx2 + 3) = "6" _
                   Or TimeString(Idx2 + 3) = "7" Or TimeString(Idx2 + 3) = "8" Or TimeString(Idx2 + 3) = "9" Or TimeString(Idx2 + 3) = "0") Then

                                specStringLenght = 3
                                specStringFull = ""
                                Do Until TimeString(Idx2 + specStringLenght) = "}"
                                    specStringFull = specStringFull & TimeString(Idx2 + specStringLenght)
                                    specStringLenght = specStringLenght + 1
                                Loop
                                Dim PY() As String = Split(specStringFull, ",")
                                If PY.Length > 1 Then
                                    MPS = "PYX"
                                    MP1 = PY(0)
                                    MP2 = PY(1)
                                ElseIf PY.Length = 1 Then
                                    MPS = "PY"
                                    MP1 = PY(0)
                                ElseIf PY.Length = 0 Then
                                    Return TimeResult
                                End If

                                If TimeString(Idx2 + specStringLenght) = "}" Then
                                    If PlaceHolders.Contains("{pya" & specStringFull & "}") Then
                                        MyTime = PlaceHolders.Item("{pya" & specStringFull & "}")
                                    Else
                                        MyTime = mvarSelectedCube.FromUniqueTimeMemberLag(FilterMembersColection(0), 0, Nothing, MP1, MP2, MPS)
                                        PlaceHolders.Add(MyTime, "{pya" & specStringFull & "}")
                                    End If
                                    TimeResult = Replace(TimeResult, "{pya" & specStringFull & "}", MyTime)
                                    Exit For
                                End If

                            End If

                        ElseIf TimeString(Idx2) = "c" Then
                        End If
                    Next

                Next

            Catch ex As Exception
                ' This catches every failure: look-ahead past the end of a piece, a missing "}",
                ' an empty FilterMembersColection or an error from the cube. The text is returned
                ' with whatever replacements were made before the failure, and nothing is
                ' reported.
                Return TimeResult
            End Try
        End If
        ' Reached only after every piece has been scanned without an exception.
        Return TimeResult
    End Function

End Class
End Namespace
