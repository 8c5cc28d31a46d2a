' Splits an MDX query into its WITH, SELECT, FROM, WHERE and CELL PROPERTIES clauses and stores
' them on a QueryResult. It also rebuilds the SELECT list with one entry per axis, in axis-number
' order. ParseMdxCommand2005 first rewrites each axis name to the "ON AXIS(n)" form, then locates
' the clause keywords. It hands any WITH block to ParseMDXWithCommand, which puts each SET,
' MEMBER, CACHE or CELL CALCULATION definition on its own line. ExtractQueryHierarchies maps the
' hierarchies of an executed cell set back onto the selected cube, and exits early unless
' MyQueryResult.CellSet and SelectedCube are both set.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server.ServerDefinitions
Imports GarroTix.Commondefinitions
Imports Microsoft.AnalysisServices.AdomdClient
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports Microsoft.VisualBasic.Logging
Imports System.Data.OleDb
Imports System.Runtime.InteropServices
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.CommandParserProc
Imports GarroTix.CommonErrorInfo.ErrorInfo

Partial Public Class CommonRoutines

    ''' <summary>
    ''' Fills MyQueryResult.SourceMdx, WithClause, SelectClause, FromClause, WhereClause and
    ''' CellPropertiesClause, and adds one QueryAxisObject per axis found. The outer Catch swallows
    ''' every failure, so after an exception the fields already assigned keep their new values and
    ''' the rest stay as they were. MyIsInternalQuery makes RemoveMDXComments run first.
    ''' </summary>
    Public Shared Sub ParseMdxCommand2005(ByVal MyMdxCommand As String, ByRef MyQueryResult As QueryResult, Optional ByVal MyIsInternalQuery As Boolean = False)
        Dim CommandBlock As String
        Dim CellPropPosition As Integer
        Dim I As Integer
        Dim K As Integer
        Dim SelectClausePosition As Integer
        Dim CubeClausePosition As Integer
        Dim WhereClausePosition As Integer
        Dim FromClause As String = String.Empty
        Dim SelectClause As String
        Dim SubCubeClause As String = ""
        Dim TempAxisClause As QueryAxisObject

        Dim SaveMdxCommand As String = ""
        Dim AxisPosition As Integer
        Dim OnAxisPos As Integer
        Dim LastAxisPos As Integer
        Dim AxisCount As Integer
        Dim AxisClauses() As String
        Dim WithCommandBlock As String
        Dim WhereCommandBlock As String
        Dim SubCubeProcessed As Boolean
        Dim OriginalSelectClause As String
        Dim UsedAxes() As String

        Dim TrailerCount As Integer

        Try

            AxisClauses = Nothing

            If MyIsInternalQuery = True Then
                MyMdxCommand = RemoveMDXComments(MyMdxCommand)
            End If
            ' Named axes are rewritten case-insensitively to the numbered form so the axis loop
            ' below has a single pattern to search for. For example, "{[Measures].[X]} ON COLUMNS"
            ' becomes "{[Measures].[X]} ON AXIS(0)".
            MyMdxCommand = Trim(Replace(MyMdxCommand, "ON COLUMNS", "ON AXIS(0)", , , CompareMethod.Text))
            MyMdxCommand = Trim(Replace(MyMdxCommand, "ON ROWS", "ON AXIS(1)", , , CompareMethod.Text))
            MyMdxCommand = Trim(Replace(MyMdxCommand, "ON PAGES", "ON AXIS(2)", , , CompareMethod.Text))
            MyMdxCommand = Trim(Replace(MyMdxCommand, "ON SECTIONS", "ON AXIS(3)", , , CompareMethod.Text))
            MyMdxCommand = Trim(Replace(MyMdxCommand, "ON CHAPTERS", "ON AXIS(4)", , , CompareMethod.Text))

            ' Numbers are replaced from 127 downward so longer numbers go first. Doing " ON 1"
            ' before " ON 12" would turn " ON 12" into " ON AXIS(1)2". The second Replace also
            ' catches "ON n" at the start of a new line after CR LF, and swaps that line break for
            ' a space.
            For I = 127 To 0 Step -1
                MyMdxCommand = Trim(Replace(MyMdxCommand, " ON " & I, " ON AXIS(" & I & ")", , , CompareMethod.Text))
                MyMdxCommand = Trim(Replace(MyMdxCommand, Chr(13) & Chr(10) & "ON " & I, " ON AXIS(" & I & ")", , , CompareMethod.Text))
            Next

            MyMdxCommand = OptimizeMdxCommand(MyMdxCommand)

            ' SourceMdx receives the normalized text, not the string as the caller passed it.
            MyQueryResult.SourceMdx = MyMdxCommand

            ' The token search is tried first. The InStrRev fallbacks return the last textual
            ' occurrence, first followed by CR LF and then bare.
            SelectClausePosition = FindMDXTokenPosition(MyMdxCommand, "SELECT", 1, True, True)
            If SelectClausePosition = 0 Then
                SelectClausePosition = InStrRev(MyMdxCommand, "SELECT" & Chr(13) & Chr(10), , CompareMethod.Text)
            End If
            If SelectClausePosition = 0 Then
                SelectClausePosition = InStrRev(MyMdxCommand, "SELECT", , CompareMethod.Text)
            End If

            'Detect CubeClause
            CubeClausePosition = FindMDXTokenPosition(MyMdxCommand, "FROM", 1, True, True)
            ' Uses the same fallback chain as SELECT, with an extra "FROM(" form for a FROM
            ' written directly against a parenthesized expression.
            If CubeClausePosition = 0 Then
                CubeClausePosition = InStrRev(MyMdxCommand, "FROM" & Chr(13) & Chr(10), , CompareMethod.Text)
            End If
            If CubeClausePosition = 0 Then
                CubeClausePosition = InStrRev(MyMdxCommand, "FROM(", , CompareMethod.Text)
            End If
            If CubeClausePosition = 0 Then
                CubeClausePosition = InStrRev(MyMdxCommand, "FROM", , CompareMethod.Text)
            End If

            'Detect SubCube
            SubCubeProcessed = True
            ' SubCubeProcessed stays True unless the text after FROM, up to CELL PROPERTIES,
            ' begins with a parenthesis and contains no WHERE. In that case the WHERE search below
            ' is skipped and WhereClausePosition keeps its default of 0, so no WHERE is taken as
            ' the slicer.
            SubCubeClause = ""
            If CubeClausePosition > 0 Then
                CellPropPosition = FindMDXTokenPosition(MyMdxCommand, "CELL PROPERTIES", 1, True, True)
                If CellPropPosition > 0 Then
                    SubCubeClause = OptimizeMdxCommand(Mid(MyMdxCommand, CubeClausePosition + Len("FROM"), CellPropPosition - CubeClausePosition - Len("FROM")))
                Else
                    SubCubeClause = OptimizeMdxCommand(Mid(MyMdxCommand, CubeClausePosition + Len("FROM")))
                End If

                ' Line breaks become spaces so the parenthesis and WHERE checks work on a single
                ' line.
                If SubCubeClause <> "" Then
                    SubCubeClause = SubCubeClause.Trim
                    SubCubeClause = Replace(SubCubeClause, Chr(13) & Chr(10), " ")
                    SubCubeClause = Replace(SubCubeClause, Chr(13), " ")
                    SubCubeClause = Replace(SubCubeClause, Chr(10), " ")
                    SubCubeClause = SubCubeClause.Trim
                    'Check if it actually is a Subcube query or it a true sub-query
                    If InStr(SubCubeClause, "(") = 1 OrElse InStrRev(SubCubeClause, ")") = 1 Then
                        If Not SubCubeClause.ToUpper.Contains("WHERE") Then
                            SubCubeProcessed = False
                        End If
                    End If
                End If
            End If


            If SubCubeProcessed Then
                WhereClausePosition = FindMDXTokenPosition(MyMdxCommand, "WHERE", 1, True, True)
                If WhereClausePosition = 0 Then
                    WhereClausePosition = InStrRev(MyMdxCommand, "WHERE" & Chr(13) & Chr(10), , CompareMethod.Text)
                End If
                If WhereClausePosition = 0 Then
                    WhereClausePosition = InStrRev(MyMdxCommand, "WHERE", , CompareMethod.Text)
                End If
            End If

            ' CELL PROPERTIES is searched again here because the earlier search only ran when FROM
            ' was found.
            CellPropPosition = FindMDXTokenPosition(MyMdxCommand, "CELL PROPERTIES", 1, True, True)
            ' The WITH block is the text between a leading WITH and SELECT. For "WITH MEMBER x AS
            ' 1 SELECT ...", SELECT is at 20, so Mid(cmd, 5, 20 - 4 - 1) takes characters 5 to 19,
            ' which trim to "MEMBER x AS 1". A WITH that is not the first word is ignored.
            If UCase(Left(MyMdxCommand, Len("WITH"))) = UCase("WITH") Then
                WithCommandBlock = Trim(Mid(MyMdxCommand, Len("WITH") + 1, SelectClausePosition - Len("WITH") - 1))
            Else
                WithCommandBlock = ""
            End If

            WithCommandBlock = AppendLeadingSpaces(WithCommandBlock)

            ' Everything after CELL PROPERTIES, skipping one separator character, is kept as the
            ' cell properties list.
            If CellPropPosition > 0 Then
                CommandBlock = Trim(Mid(MyMdxCommand, CellPropPosition + Len("CELL PROPERTIES") + 1))
            Else
                CommandBlock = ""
            End If

            CommandBlock = AppendLeadingSpaces(CommandBlock)

            ' The slicer ends at CELL PROPERTIES only when that keyword comes after WHERE;
            ' otherwise it runs to the end of the command.
            If WhereClausePosition > 0 Then
                If CellPropPosition > 0 AndAlso CellPropPosition > WhereClausePosition + Len("WHERE") Then
                    WhereCommandBlock = Trim(Mid(MyMdxCommand, WhereClausePosition + Len("WHERE") + 1, CellPropPosition - WhereClausePosition - Len("WHERE") - 1))
                Else
                    WhereCommandBlock = Trim(Mid(MyMdxCommand, WhereClausePosition + Len("WHERE") + 1))
                End If
            Else
                WhereCommandBlock = ""
            End If

            WhereCommandBlock = AppendLeadingSpaces(WhereCommandBlock)


            'Ensure Retrieve from Subcube
            If WhereClausePosition > 0 Then
                ' The FROM text ends at WHERE when there is one, else at CELL PROPERTIES, else at
                ' the end of the command. It stays empty when neither FROM nor WHERE was found.
                FromClause = Trim(Mid(MyMdxCommand, CubeClausePosition + Len("FROM"), WhereClausePosition - CubeClausePosition - Len("FROM")))
            Else
                If CellPropPosition > 0 Then
                    If CubeClausePosition > 0 Then
                        FromClause = Trim(Mid(MyMdxCommand, CubeClausePosition + Len("FROM"), CellPropPosition - CubeClausePosition - Len("FROM")))
                    End If
                Else
                    If CubeClausePosition > 0 Then
                        FromClause = OptimizeMdxCommand(Mid(MyMdxCommand, CubeClausePosition + Len("FROM")))
                    End If
                End If
            End If
            FromClause = AppendLeadingSpaces(FromClause)

            'Ensure Retrieve from Subcube
            If CubeClausePosition > 0 Then
                ' The axis list is the text between SELECT and FROM, or everything after SELECT
                ' when no FROM was found.
                SelectClause = Trim(Mid(MyMdxCommand, SelectClausePosition + Len("SELECT"), CubeClausePosition - SelectClausePosition - Len("SELECT")))
            Else
                SelectClause = Trim(Mid(MyMdxCommand, SelectClausePosition + Len("SELECT")))
            End If
            SelectClause = AppendLeadingSpaces(SelectClause)

            If WithCommandBlock <> "" Then
                WithCommandBlock = ParseMDXWithCommand(WithCommandBlock)
            End If

            WithCommandBlock = Trim(WithCommandBlock)
            SelectClause = Trim(SelectClause)
            FromClause = Trim(FromClause)
            WhereCommandBlock = Trim(WhereCommandBlock)
            CommandBlock = Trim(CommandBlock)

            ' The clause properties are set before axis parsing, so they survive if the axis code
            ' below throws.
            MyQueryResult.WithClause = WithCommandBlock
            MyQueryResult.SelectClause = SelectClause
            MyQueryResult.FromClause = FromClause
            MyQueryResult.WhereClause = WhereCommandBlock
            MyQueryResult.CellPropertiesClause = CommandBlock


            OriginalSelectClause = SelectClause


            ' If RemoveExtraBlanks throws, the unchanged text is used instead of abandoning the
            ' parse.
            Try
                SelectClause = MyQueryResult.RemoveExtraBlanks(SelectClause)
            Catch ex As Exception
                SelectClause = OriginalSelectClause
            End Try
            AxisCount = 0
            LastAxisPos = 0

            ' Each pass cuts the text from just after the previous axis's closing ")" through the
            ' next "ON AXIS(n)" and its ")". As a result, every AxisClauses entry ends with its
            ' own "ON AXIS(n)".
            OnAxisPos = InStr(LastAxisPos + 1, SelectClause, "ON AXIS(", CompareMethod.Text)

            Do While OnAxisPos > 0

                AxisPosition = 0
                ' TrailerCount is the position of the ")" that closes the axis number, and it
                ' becomes LastAxisPos for the next pass.
                TrailerCount = InStr(OnAxisPos + Len("ON AXIS("), SelectClause, ")", CompareMethod.Text)

                ReDim Preserve AxisClauses(AxisCount)

                ' From the third axis on, the cut starts after the first comma in the segment. The
                ' first two entries keep any leading comma, which the cleanup loop below removes.
                If AxisCount > 1 Then
                    AxisPosition = InStr(1, Trim(Mid(SelectClause, LastAxisPos + 1, TrailerCount - LastAxisPos)), ",", CompareMethod.Text)
                    AxisClauses(AxisCount) = Trim(Mid(SelectClause, LastAxisPos + AxisPosition + 1, TrailerCount - LastAxisPos - AxisPosition))
                    AxisClauses(AxisCount) = StripLeadingTokens(AxisClauses(AxisCount), Chr(13) & Chr(10))
                    AxisClauses(AxisCount) = StripTrailingTokens(AxisClauses(AxisCount), Chr(13) & Chr(10))
                Else
                    AxisClauses(AxisCount) = Trim(Mid(SelectClause, LastAxisPos + 1, TrailerCount - LastAxisPos))
                    AxisClauses(AxisCount) = StripLeadingTokens(AxisClauses(AxisCount), Chr(13) & Chr(10))
                    AxisClauses(AxisCount) = StripTrailingTokens(AxisClauses(AxisCount), Chr(13) & Chr(10))
                End If
                AxisClauses(AxisCount) = Trim(AxisClauses(AxisCount))

                LastAxisPos = TrailerCount
                OnAxisPos = InStr(LastAxisPos + 1, SelectClause, "ON AXIS(", CompareMethod.Text)
                AxisCount = AxisCount + 1
            Loop

            ' Removes one leading comma, then leading line-break characters left over from the
            ' separators between axes.
            For I = 0 To AxisCount - 1
                If Left(AxisClauses(I), 1) = "," Then
                    AxisClauses(I) = Trim(Mid(AxisClauses(I), 2))
                End If
                If Left(AxisClauses(I), 2) = Chr(13) & Chr(10) Then
                    AxisClauses(I) = Trim(Mid(AxisClauses(I), 3))
                End If
                If Left(AxisClauses(I), 1) = Chr(13) Then
                    AxisClauses(I) = Trim(Mid(AxisClauses(I), 2))
                End If
                If Left(AxisClauses(I), 1) = Chr(10) Then
                    AxisClauses(I) = Trim(Mid(AxisClauses(I), 2))
                End If
            Next

            'Sort to correct Axis position
            ReDim Preserve UsedAxes(AxisCount - 1)
            ' Reorders the axes by number. For each target number I, each clause's digits are read
            ' from between "(" and the final ")", trying one, two, then three digits. For example,
            ' "{[B]} ON AXIS(0)" has "(" third from the end, so its single digit 0 matches I = 0
            ' and UsedAxes(0) becomes "{[B]} ", with the ON AXIS suffix cut off. A failed CInt is
            ' ignored, and a number with no matching clause leaves its slot Nothing.
            For I = 0 To AxisCount - 1
                For K = 0 To AxisCount - 1
                    If Mid(AxisClauses(K), Len(AxisClauses(K)) - 2, 1) = "(" Then
                        Try
                            If CInt(Mid(AxisClauses(K), Len(AxisClauses(K)) - 1, 1)) = I Then
                                UsedAxes(I) = Left(AxisClauses(K), InStr(1, AxisClauses(K), "ON AXIS(", CompareMethod.Text) - 1)
                                Exit For
                            End If
                        Catch ex As Exception
                        End Try
                    ElseIf Mid(AxisClauses(K), Len(AxisClauses(K)) - 3, 1) = "(" Then
                        Try
                            If CInt(Mid(AxisClauses(K), Len(AxisClauses(K)) - 2, 2)) = I Then
                                UsedAxes(I) = Left(AxisClauses(K), InStr(1, AxisClauses(K), "ON AXIS(", CompareMethod.Text) - 1)
                                Exit For
                            End If
                        Catch ex As Exception
                        End Try
                    Else
                        Try
                            If CInt(Mid(AxisClauses(K), Len(AxisClauses(K)) - 3, 3)) = I Then
                                UsedAxes(I) = Left(AxisClauses(K), InStr(1, AxisClauses(K), "ON AXIS(", CompareMethod.Text) - 1)
                                Exit For
                            End If
                        Catch ex As Exception
                        End Try
                    End If
                Next K
            Next I


            ' The SELECT clause is rebuilt from the reordered sets alone, joined by a comma and CR
            ' LF. So "{[A]} ON AXIS(1), {[B]} ON AXIS(0)" comes back as "{[B]}" then "{[A]}". When
            ' no axis was found, the stored SelectClause ends up empty.
            SelectClause = ""
            For I = 0 To AxisCount - 1
                ' Each QueryAxisObject is added in axis-number order, starting from axis 0.
                TempAxisClause = MyQueryResult.QueryAxisObjects.Add(OptimizeMdxCommand(UsedAxes(I)))
                If I < AxisCount - 1 Then
                    SelectClause = SelectClause & OptimizeMdxCommand(UsedAxes(I)) & "," & Chr(13) & Chr(10)
                Else
                    SelectClause = SelectClause & OptimizeMdxCommand(UsedAxes(I))
                End If
            Next
            If Not MyIsInternalQuery Then
                MyMdxCommand = SaveMdxCommand
            End If
            MyQueryResult.SelectClause = SelectClause

        Catch ex As Exception

            If Not MyIsInternalQuery Then
                MyMdxCommand = SaveMdxCommand
            End If


        End Try
    End Sub

    ''' <summary>
    ''' Returns the WITH block with each definition on its own line. The text is normalized and
    ''' split on SET, MEMBER, CACHE and CELL CALCULATION by SplitStringByTokens. The non-empty
    ''' pieces are joined, each with a leading space and a trailing "|" marker, and the markers
    ''' finally become CR LF. On an exception, the text as far as it was processed is returned.
    ''' </summary>
    Public Shared Function ParseMDXWithCommand(ByVal WithCommandClause As String) As String
        Dim I As Integer
        Dim TokenArray As String() = New String() {"SET", "MEMBER", "CACHE", "CELL CALCULATION"}
        Dim Result As String() = Nothing
        Dim MyClause As String = String.Empty
        Try

            MyClause = WithCommandClause
            MyClause = OptimizeMdxCommand(MyClause)

            ' Tabs become three spaces before the second OptimizeMdxCommand pass.
            MyClause = Trim(Replace(MyClause, vbTab, "   "))

            MyClause = OptimizeMdxCommand(MyClause)

            Result = CommonRoutines.SplitStringByTokens(MyClause, TokenArray)

            If Not IsNothing(Result) Then
                If Result.Length > 0 Then
                    MyClause = ""
                    For I = Result.GetLowerBound(0) To Result.GetUpperBound(0)
                        ' Any "|" inside a piece is dropped so that only the markers added below
                        ' turn into line breaks.
                        Result(I) = Replace(Result(I), "|", "")
                        Result(I) = OptimizeMdxCommand(Result(I))
                        If Result(I).Length > 0 Then
                            MyClause = MyClause & " " & Result(I) & "|"
                        End If
                    Next
                End If
            End If

            ' When the split returns Nothing or an empty array, this runs on the normalized input
            ' itself.
            MyClause = Replace(MyClause, "|", Chr(13) & Chr(10))

            Return MyClause

        Catch ex As Exception
            Return MyClause
        End Try
    End Function


    ''' <summary>
    ''' Rebuilds CPColumnQueryHierarchies from axis 0 and CPRowQueryHierarchies from axis 1 of
    ''' MyQueryResult.CellSet. Each returned hierarchy is resolved by unique name to the cube's own
    ''' Heirarchy object, and hierarchies the cube does not resolve are skipped.
    ''' </summary>
    Public Shared Sub ExtractQueryHierarchies(ByRef MyQueryResult As QueryResult)

        Dim TempAxis0 As Axis = Nothing
        Dim TempAxis1 As Axis = Nothing
        Dim ResultTempHeirarchy As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy
        Dim TempHeirarchy As Microsoft.AnalysisServices.AdomdClient.Hierarchy


        If MyQueryResult Is Nothing Then
            Exit Sub
        End If

        ' Both lists are cleared before the early exits, so a missing cube or cell set leaves them
        ' empty rather than holding old entries.
        MyQueryResult.CPColumnQueryHierarchies.Clear()
        MyQueryResult.CPRowQueryHierarchies.Clear()

        If MyQueryResult.SelectedCube Is Nothing Then
            Exit Sub
        End If

        If MyQueryResult.CellSet Is Nothing Then
            Exit Sub
        End If

        'Case of no subcube (single axis) only
        If MyQueryResult.CellSet.Axes.Count > 0 AndAlso Not MyQueryResult.CellSet.Axes(0) Is Nothing Then
            ' Axis 1 is only read when axis 0 exists.
            TempAxis0 = MyQueryResult.CellSet.Axes(0)
            If MyQueryResult.CellSet.Axes.Count > 1 AndAlso Not MyQueryResult.CellSet.Axes(1) Is Nothing Then
                TempAxis1 = MyQueryResult.CellSet.Axes(1)
            End If
        End If

        If Not TempAxis0 Is Nothing AndAlso Not TempAxis0.Set Is Nothing AndAlso Not TempAxis0.Set.Hierarchies Is Nothing AndAlso TempAxis0.Set.Hierarchies.Count > 0 Then
            For Each TempHeirarchy In TempAxis0.Set.Hierarchies
                ResultTempHeirarchy = Nothing
                ' For a server flagged IsMondrian, a unique name without enclosing brackets is
                ' wrapped in "[" and "]" before lookup.
                If MyQueryResult.SelectedCube.Server.IsMondrian Then
                    If TempHeirarchy.UniqueName.StartsWith("[") AndAlso TempHeirarchy.UniqueName.EndsWith("]") Then
                        ResultTempHeirarchy = MyQueryResult.SelectedCube.HeirarchyFromUniqueName(TempHeirarchy.UniqueName)
                    Else
                        ResultTempHeirarchy = MyQueryResult.SelectedCube.HeirarchyFromUniqueName("[" & TempHeirarchy.UniqueName & "]")
                    End If
                Else
                    ResultTempHeirarchy = MyQueryResult.SelectedCube.HeirarchyFromUniqueName(TempHeirarchy.UniqueName)
                End If
                If Not ResultTempHeirarchy Is Nothing Then
                    MyQueryResult.CPColumnQueryHierarchies.Add(ResultTempHeirarchy)
                End If
            Next
        End If

        ' Uses the same resolution as axis 0, but fills the row list.
        If Not TempAxis1 Is Nothing AndAlso Not TempAxis1.Set Is Nothing AndAlso Not TempAxis1.Set.Hierarchies Is Nothing AndAlso TempAxis1.Set.Hierarchies.Count > 0 Then
            For Each TempHeirarchy In TempAxis1.Set.Hierarchies
                ResultTempHeirarchy = Nothing
                If MyQueryResult.SelectedCube.Server.IsMondrian Then
                    If TempHeirarchy.UniqueName.StartsWith("[") AndAlso TempHeirarchy.UniqueName.EndsWith("]") Then
                        ResultTempHeirarchy = MyQueryResult.SelectedCube.HeirarchyFromUniqueName(TempHeirarchy.UniqueName)
                    Else
                        ResultTempHeirarchy = MyQueryResult.SelectedCube.HeirarchyFromUniqueName("[" & TempHeirarchy.UniqueName & "]")
                    End If
                Else
                    ResultTempHeirarchy = MyQueryResult.SelectedCube.HeirarchyFromUniqueName(TempHeirarchy.UniqueName)
                End If
                If Not ResultTempHeirarchy Is Nothing Then
                    MyQueryResult.CPRowQueryHierarchies.Add(ResultTempHeirarchy)
                End If
            Next
        End If

    End Sub


End Class
