' Splits an MDX query into its WITH, SELECT, FROM, WHERE and CELL PROPERTIES clauses and stores
' them on a QueryResult, together with one axis object per axis. ParseMdxCommand first rewrites
' every axis name into the numbered "ON AXIS(n)" form. It then finds each clause keyword, through
' FindMDXTokenPosition first and case-insensitive InStrRev searches after that, and slices out the
' text between the keywords. Finally the select clause is cut at each ON AXIS( marker, the pieces
' are put in axis-number order and added to QueryAxisObjects, and SelectClause is rebuilt from
' them.
Imports GarroTix.Connectors.MSOlap80.AdomdClient
Imports GarroTix.Connectors.MSOlap80.AdomdServer
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTixErrorInfo

Partial Public Class CommonRoutines
    ''' <summary>
    ''' The field is Public and not ReadOnly, so any caller can reassign it, and the new value is
    ''' seen by every user of the class.
    ''' </summary>
    Public Shared ReplaceDoubleBracketsString As String = "€€|\|||€€€\|||"
#Region "MDX Parsing"

    ''' <summary>
    ''' Fills the clause fields and axis objects of MyQueryResult from MyMdxCommand. It returns
    ''' at once when no cube is selected, and servers other than MSOLAPServer_2000 are handed to
    ''' ParseMdxCommand2005. Any exception ends parsing silently, and fields already assigned
    ''' keep their values.
    ''' </summary>
    Public Shared Sub ParseMdxCommand(ByVal MyMdxCommand As String, ByRef MyQueryResult As QueryResult, Optional ByVal MyIsInternalQuery As Boolean = False)
        If MyQueryResult.SelectedCube Is Nothing Then
            Exit Sub
        End If

        If Not MyQueryResult.SelectedCube.ServerType = OlapServerType.MSOLAPServer_2000 Then
            ParseMdxCommand2005(MyMdxCommand, MyQueryResult, MyIsInternalQuery)
            Exit Sub
        End If

        ' These are declared before the Try and start empty. They reach MyQueryResult only after
        ' every clause has been sliced, so an exception during slicing leaves the clause fields
        ' untouched.
        Dim MyFromClause As String
        Dim MyFilterClause As String
        MyFromClause = String.Empty
        MyFilterClause = String.Empty
        Try
            Dim i As Integer
            Dim j As Integer
            Dim k As Integer
            Dim Counter As Integer
            Dim MyAxisDefinitions() As String = Nothing
            Dim p As Integer
            Dim q As Integer
            Dim AxisCounter As Integer
            Dim MyQueryAxisObject As QueryAxisObject
            Dim z As Integer
            Dim w As Integer
            Dim E As Integer
            Dim MyTempSelectClause As String
            Dim MyTempWithClause As String
            Dim MyMDXScriptClause As String
            Dim MyResultAxisDefinitions() As String = Nothing
            Dim MyTempSelectClause2 As String
            If MyIsInternalQuery Or MyQueryResult.SelectedCube.ServerType = OlapServerType.MSOLAPServer_2000 Then
                MyMdxCommand = RemoveMDXComments(MyMdxCommand)
            End If
            ' Named axes become numbered ones, so later code only has to search for "ON AXIS(".
            ' vbTextCompare makes each match case-insensitive, so "on rows" also becomes "ON
            ' AXIS(1)".
            MyMdxCommand = Trim(Replace(MyMdxCommand, "ON COLUMNS", "ON AXIS(0)", , , vbTextCompare))
            MyMdxCommand = Trim(Replace(MyMdxCommand, "ON ROWS", "ON AXIS(1)", , , vbTextCompare))
            MyMdxCommand = Trim(Replace(MyMdxCommand, "ON PAGES", "ON AXIS(2)", , , vbTextCompare))
            MyMdxCommand = Trim(Replace(MyMdxCommand, "ON SECTIONS", "ON AXIS(3)", , , vbTextCompare))
            MyMdxCommand = Trim(Replace(MyMdxCommand, "ON CHAPTERS", "ON AXIS(4)", , , vbTextCompare))
            ' The count runs down from 127 so that longer numbers are replaced before their
            ' prefixes. Counting up, " ON 1" would turn " ON 12" into " ON AXIS(1)2". The second
            ' Replace catches an ON that starts a line and turns the CRLF before it into a space.
            For Counter = 127 To 0 Step -1
                MyMdxCommand = Trim(Replace(MyMdxCommand, " ON " & CStr(Counter), " ON AXIS(" & CStr(Counter) & ")", , , vbTextCompare))
                MyMdxCommand = Trim(Replace(MyMdxCommand, vbCrLf & "ON " & CStr(Counter), " ON AXIS(" & CStr(Counter) & ")", , , vbTextCompare))
            Next Counter
            MyMdxCommand = OptimizeMdxCommand(MyMdxCommand)
            ' SourceMdx receives the rewritten text after the axis replacements and
            ' OptimizeMdxCommand, not the text the caller passed in.
            MyQueryResult.SourceMdx = MyMdxCommand
            ' Positions are 1-based and 0 means not found. Each InStrRev fallback takes the last
            ' case-insensitive occurrence, and the keyword followed by CRLF is tried before the
            ' bare keyword.
            i = FindMDXTokenPosition(MyMdxCommand, "SELECT", 1, True, True)
            If i = 0 Then
                i = InStrRev(MyMdxCommand, "SELECT" & vbCrLf, , vbTextCompare)
            End If
            If i = 0 Then
                i = InStrRev(MyMdxCommand, "SELECT", , vbTextCompare)
            End If
            j = FindMDXTokenPosition(MyMdxCommand, "FROM", 1, True, True)
            If j = 0 Then
                j = InStrRev(MyMdxCommand, "FROM" & vbCrLf, , vbTextCompare)
            End If
            If j = 0 Then
                ' This catches FROM written directly against an opening parenthesis, with no space
                ' between them.
                j = InStrRev(MyMdxCommand, "FROM(", , vbTextCompare)
            End If
            If j = 0 Then
                j = InStrRev(MyMdxCommand, "FROM", , vbTextCompare)
            End If
            p = FindMDXTokenPosition(MyMdxCommand, "WHERE", 1, True, True)
            If p = 0 Then
                p = InStrRev(MyMdxCommand, "WHERE" & vbCrLf, , vbTextCompare)
            End If
            If p = 0 Then
                p = InStrRev(MyMdxCommand, "WHERE", , vbTextCompare)
            End If
            ' CELL PROPERTIES has no fallback search, so k = 0 simply means the clause is treated
            ' as absent.
            k = FindMDXTokenPosition(MyMdxCommand, "CELL PROPERTIES", 1, True, True)
            ' The WITH text is everything between the leading WITH and SELECT. For "WITH MEMBER x
            ' AS 1 SELECT", SELECT starts at 20, so Mid starts at 5 and takes 15 characters, which
            ' trim to "MEMBER x AS 1".
            If UCase(Left(MyMdxCommand, Len("WITH"))) = UCase("WITH") Then
                MyTempWithClause = Trim(Mid(MyMdxCommand, Len("WITH") + 1, i - Len("WITH") - 1))
            Else
                MyTempWithClause = ""
            End If
            MyTempWithClause = AppendLeadingSpaces(MyTempWithClause)
            If k > 0 Then
                ' The CELL PROPERTIES text runs from just after the keyword to the end of the
                ' command.
                MyMDXScriptClause = Trim(Mid(MyMdxCommand, k + Len("CELL PROPERTIES") + 1))
            Else
                MyMDXScriptClause = ""
            End If
            MyMDXScriptClause = AppendLeadingSpaces(MyMDXScriptClause)
            If p > 0 Then
                If k > 0 Then
                    If p > 0 Then
                        ' WHERE stops where CELL PROPERTIES begins. The length k - p - 5 - 1 drops
                        ' the keyword and the space after it.
                        MyFilterClause = Trim(Mid(MyMdxCommand, p + Len("WHERE") + 1, k - p - Len("WHERE") - 1))
                    End If
                Else
                    MyFilterClause = Trim(Mid(MyMdxCommand, p + Len("WHERE") + 1))
                End If
            Else
                MyFilterClause = ""
            End If
            MyFilterClause = AppendLeadingSpaces(MyFilterClause)
            If p > 0 Then
                ' The FROM text ends at WHERE when one exists, otherwise at CELL PROPERTIES,
                ' otherwise at the end of the command. The space that follows FROM is removed by
                ' the Trim.
                MyFromClause = Trim(Mid(MyMdxCommand, j + Len("FROM"), p - j - Len("FROM")))
            Else
                If k > 0 Then
                    If j > 0 Then
                        MyFromClause = Trim(Mid(MyMdxCommand, j + Len("FROM"), k - j - Len("FROM")))
                    End If
                Else
                    If j > 0 Then
                        MyFromClause = OptimizeMdxCommand(Mid(MyMdxCommand, j + Len("FROM")))
                    End If
                End If
            End If
            MyFromClause = AppendLeadingSpaces(MyFromClause)
            If j > 0 Then
                ' The select text lies between SELECT and FROM, or runs to the end of the command
                ' when no FROM was found.
                MyTempSelectClause = Trim(Mid(MyMdxCommand, i + Len("SELECT"), j - i - Len("SELECT")))
            Else
                MyTempSelectClause = Trim(Mid(MyMdxCommand, i + Len("SELECT")))
            End If
            MyTempSelectClause = AppendLeadingSpaces(MyTempSelectClause)
            If MyTempWithClause <> "" Then
                MyTempWithClause = ParseMDXWithCommand(MyTempWithClause)
            End If
            MyTempWithClause = Trim(MyTempWithClause)
            MyTempSelectClause = Trim(MyTempSelectClause)
            MyFromClause = Trim(MyFromClause)
            MyFilterClause = Trim(MyFilterClause)
            MyMDXScriptClause = Trim(MyMDXScriptClause)
            ' SelectClause set here still holds the ON AXIS suffixes. It is overwritten at the end
            ' of parsing with the rebuilt list.
            MyQueryResult.WithClause = MyTempWithClause
            MyQueryResult.SelectClause = MyTempSelectClause
            MyQueryResult.FromClause = MyFromClause
            MyQueryResult.WhereClause = MyFilterClause
            MyQueryResult.CellPropertiesClause = MyMDXScriptClause
            MyTempSelectClause2 = MyTempSelectClause
            Try
                ' If RemoveExtraBlanks throws, the unreduced clause is used and parsing continues.
                MyTempSelectClause = MyQueryResult.RemoveExtraBlanks(MyTempSelectClause)
            Catch ex As Exception
                MyTempSelectClause = MyTempSelectClause2
            End Try
            AxisCounter = 0
            E = 0
            ' Each pass takes the text from just after the previous ")" (position E) through the
            ' ")" that closes the next "ON AXIS(", so every piece ends in its axis number. For "a
            ' ON AXIS(0), b ON AXIS(1)" the pieces are "a ON AXIS(0)" and ", b ON AXIS(1)".
            z = InStr(E + 1, MyTempSelectClause, "ON AXIS(", vbTextCompare)
            While z > 0
                w = 0
                q = InStr(z + Len("ON AXIS("), MyTempSelectClause, ")", vbTextCompare)
                ' The array grows by one slot per marker found, and ReDim Preserve keeps the
                ' earlier pieces.
                ReDim Preserve MyAxisDefinitions(AxisCounter)
                ' From the third piece onward, the characters up to the first comma are skipped.
                ' That comma is counted in the trimmed piece, while the offset is taken from E.
                If AxisCounter > 1 Then
                    w = InStr(1, Trim(Mid(MyTempSelectClause, E + 1, q - E)), ",", vbTextCompare)
                    MyAxisDefinitions(AxisCounter) = Trim(Mid(MyTempSelectClause, E + w + 1, q - E - w))
                    MyAxisDefinitions(AxisCounter) = StripLeadingTokens(MyAxisDefinitions(AxisCounter), vbCrLf)
                    MyAxisDefinitions(AxisCounter) = StripTrailingTokens(MyAxisDefinitions(AxisCounter), vbCrLf)
                Else
                    MyAxisDefinitions(AxisCounter) = Trim(Mid(MyTempSelectClause, E + 1, q - E))
                    MyAxisDefinitions(AxisCounter) = StripLeadingTokens(MyAxisDefinitions(AxisCounter), vbCrLf)
                    MyAxisDefinitions(AxisCounter) = StripTrailingTokens(MyAxisDefinitions(AxisCounter), vbCrLf)
                End If
                MyAxisDefinitions(AxisCounter) = Trim(MyAxisDefinitions(AxisCounter))
                E = q
                z = InStr(E + 1, MyTempSelectClause, "ON AXIS(", vbTextCompare)
                AxisCounter = AxisCounter + 1
            End While

            For Counter = 0 To AxisCounter - 1
                ' Only the first matching form is removed here: a leading comma, then one CRLF, CR
                ' or LF. Each removal is followed by a Trim.
                If Left(MyAxisDefinitions(Counter), 1) = "," Then
                    MyAxisDefinitions(Counter) = Trim(Mid(MyAxisDefinitions(Counter), 2))
                End If
                If Left(MyAxisDefinitions(Counter), 2) = vbCrLf Then
                    MyAxisDefinitions(Counter) = Trim(Mid(MyAxisDefinitions(Counter), 3))
                End If
                If Left(MyAxisDefinitions(Counter), 1) = vbCr Then
                    MyAxisDefinitions(Counter) = Trim(Mid(MyAxisDefinitions(Counter), 2))
                End If
                If Left(MyAxisDefinitions(Counter), 1) = vbLf Then
                    MyAxisDefinitions(Counter) = Trim(Mid(MyAxisDefinitions(Counter), 2))
                End If
            Next Counter

            ' With no ON AXIS( marker, AxisCounter is 0 and this array is empty. The loops below
            ' then do not run, and SelectClause ends as an empty string.
            ReDim Preserve MyResultAxisDefinitions(AxisCounter - 1)
            For Counter = 0 To AxisCounter - 1
                ' Finds the definition whose number, read just before the closing ")", equals
                ' Counter. The digit count follows where "(" sits before the closing ")": one,
                ' two, otherwise three. For "b ON AXIS(1)", Len = 12 and Mid(s, 11,
                ' 1) = "1".
                For z = 0 To AxisCounter - 1
                    If Mid(MyAxisDefinitions(z), Len(MyAxisDefinitions(z)) - 2, 1) = "(" Then
                        ' CInt throws on text that is not numeric. That exception lands in the
                        ' outer Catch and stops parsing, and the clause fields already assigned
                        ' keep their values.
                        If CInt(Mid(MyAxisDefinitions(z), Len(MyAxisDefinitions(z)) - 1, 1)) = Counter Then
                            ' Only the set expression before "ON AXIS(" is kept. For "b ON
                            ' AXIS(1)", InStr returns 3, so Left takes "b ".
                            MyResultAxisDefinitions(Counter) = Left(MyAxisDefinitions(z), InStr(1, MyAxisDefinitions(z), "ON AXIS(", vbTextCompare) - 1)
                            ' The jump ends the search at the first piece carrying this number, so
                            ' when two pieces share a number, the earlier one wins.
                            GoTo CheckNextAxisCounter
                        End If
                    ElseIf Mid(MyAxisDefinitions(z), Len(MyAxisDefinitions(z)) - 3, 1) = "(" Then
                        If CInt(Mid(MyAxisDefinitions(z), Len(MyAxisDefinitions(z)) - 2, 2)) = Counter Then
                            MyResultAxisDefinitions(Counter) = Left(MyAxisDefinitions(z), InStr(1, MyAxisDefinitions(z), "ON AXIS(", vbTextCompare) - 1)
                            GoTo CheckNextAxisCounter
                        End If
                    Else
                        If CInt(Mid(MyAxisDefinitions(z), Len(MyAxisDefinitions(z)) - 3, 3)) = Counter Then
                            MyResultAxisDefinitions(Counter) = Left(MyAxisDefinitions(z), InStr(1, MyAxisDefinitions(z), "ON AXIS(", vbTextCompare) - 1)
                            GoTo CheckNextAxisCounter
                        End If
                    End If
                Next z
' If no piece carries the number Counter, its slot stays Nothing and still passes through
' OptimizeMdxCommand below.
CheckNextAxisCounter:
            Next Counter
            MyTempSelectClause = ""

            For Counter = 0 To AxisCounter - 1
                ' Axis objects are added in numeric axis order, not in the order the axes appear
                ' in the query.
                MyQueryAxisObject = MyQueryResult.QueryAxisObjects.Add(OptimizeMdxCommand(MyResultAxisDefinitions(Counter)))
                If Counter < AxisCounter - 1 Then
                    ' The rebuilt clause joins the axis sets with a comma and CRLF and drops the
                    ' ON AXIS suffixes. Sets "a" and "b" become "a," CRLF "b".
                    MyTempSelectClause = MyTempSelectClause & OptimizeMdxCommand(MyResultAxisDefinitions(Counter)) & "," & vbCrLf
                Else
                    MyTempSelectClause = MyTempSelectClause & OptimizeMdxCommand(MyResultAxisDefinitions(Counter))
                End If
            Next Counter
            MyQueryResult.SelectClause = MyTempSelectClause
        Catch ex As Exception
        End Try

    End Sub

#End Region


End Class
