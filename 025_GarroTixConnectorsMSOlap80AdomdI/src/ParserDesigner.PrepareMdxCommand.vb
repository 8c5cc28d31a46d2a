' Builds the MDX text for one query axis and stores it in mvarSelectClause, with a second routine
' for pivot layouts that the first hands off to when IsPivotTable is set. Both routines run the
' same pipeline: refresh the hierarchy and member lists through the Extract methods, write
' axis-specific opening tokens, build a set from the available hierarchies in
' mvarParserHeirarchies, close the wrappers in reverse order and append the axis clause. The set
' is either a single braced set, nested Generate calls or nested CrossJoin calls. Tokens are
' joined with a pipe character, and the finished text goes through OptimizeMdxCommand before it is
' stored. Instance state such as IsNullableAxis, EnableDistinctMembers, UseGenerateFunction,
' ParserFunctions, CPHeirarchies and the member property clauses decides which pieces appear.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports System.Windows.Forms
Imports System.Data.SqlTypes
Imports GarroTix.Strings
Imports GarroTix.GarroTixException
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Trees
Imports GarroTix.DateTimes
Imports GarroTix.CommonVariables
Imports GarroTix.Logging

Partial Public Class ParserDesigner

#Region "Public Methods."

#Region "PrepareMdxCommand"

    ''' <summary>
    ''' Returns True once mvarSelectClause has been assigned. Returns False, without this method
    ''' assigning mvarSelectClause, when there is no hierarchy or none is available.
    ''' MyTupleExpression is only forwarded to the pivot routine, and neither routine reads it
    ''' otherwise. Text built for axis 1 starts with a comma and has no SELECT, so it only forms a
    ''' statement when placed after the axis 0 text. Axis 2 yields a WHERE clause, and an undefined
    ''' axis yields the bare set.
    ''' </summary>
    Public Overridable Function PrepareMdxCommand(Optional ByVal AxisIndex As ParserAxisIndex = ParserAxisIndex.AxisIndexUndefined, Optional ByVal MyTupleExpression As String = "") As Boolean
        ''''''''''''''''''''' Prepare Mdx Command''''''''''''''''''' 

        Dim Count As Integer
        ' IsDoneOK is only set to True at the very end. The early exits below leave through Exit
        ' Function and return the Boolean default, False.
        Dim IsDoneOK As Boolean = False


        ' Pivot layouts take the separate path entirely. Nothing below runs for them, including
        ' the extraction and the axis bookkeeping.
        If IsPivotTable = True Then
            Return PrepareMdxCommand_Pivot(AxisIndex, MyTupleExpression)

#Disable Warning BC42105 ' Function doesn't return a value on all code paths
#Disable Warning BC42105 ' Function doesn't return a value on all code paths
        End If

        IsDoneOK = False
        ' The axis is recorded on the instance before any early exit, so it holds the last
        ' requested axis even when no text is built.
        ParserAxisIndex = AxisIndex

#Enable Warning BC42105 ' Function doesn't return a value on all code paths
#Disable Warning BC42105 ' Function doesn't return a value on all code paths

        ' The hierarchy list is rebuilt on every call from one of two sources, chosen by
        ' ShowConnectedHeirarchiesOnly. In both cases members are extracted after the hierarchies.
        If ShowConnectedHeirarchiesOnly = True Then
            ExtractHeirarchies()
            ExtractMembers()
        Else
            ExtractHeirarchies_CheckBoxes()
            ExtractMembers()
        End If

        ' Each of these three guards exits before MyRowsMdx is built, so mvarSelectClause keeps
        ' whatever value it had.
        If mvarParserHeirarchies Is Nothing Then
            Exit Function
        End If

        If mvarParserHeirarchies.Count <= 0 Then
            Exit Function
        End If


        ' Count can be positive while AvailableCount is zero. Every set-building branch below is
        ' chosen by AvailableCount and reads entries 0 to AvailableCount - 1 of the collection.
        If mvarParserHeirarchies.AvailableCount <= 0 Then
            Exit Function
        End If

        ' Each token is written with a trailing pipe, for example SELECT |NON EMPTY|{|. The pipes
        ' stay in the text until OptimizeMdxCommand is applied at the end.
        Dim MyRowsMdx As String = ""

        ' Opening tokens per axis. Whatever is opened here is closed by the matching Select Case
        ' after the set, in reverse order. An undefined axis or any other value adds nothing.
        Select Case AxisIndex
            Case -1
                ' Undefined
            Case 0 ' Columns
                ' Only axis 0 begins the statement with SELECT.
                MyRowsMdx = MyRowsMdx + "SELECT |"
                If IsNullableAxis = True Then
                    MyRowsMdx = MyRowsMdx + "NON EMPTY|"
                End If

                ' Filter is opened first, then Distinct, then the functions. They therefore nest
                ' as Filter(Distinct(F(set))), and the closing section undoes them from the inside
                ' out.
                If mvarMemberPropertyFilterClause <> "" Then
                    MyRowsMdx = MyRowsMdx + "Filter|(|"
                End If

                If EnableDistinctMembers = True Then
                    MyRowsMdx = MyRowsMdx + "Distinct|(|"
                End If

                If Not Me.ParserFunctions Is Nothing Then
                    If Me.ParserFunctions.Count > 0 Then
                        ' The list is walked backwards, so its first entry ends up innermost. With
                        ' ParserFunctions holding TopCount then Order, this writes
                        ' Order|(|TopCount|(|, giving Order(TopCount(set ...)).
                        For Count = Me.ParserFunctions.Count - 1 To 0 Step -1
                            ' Local functions and any function named Generate get no opener here.
                            If Me.ParserFunctions(Count).FunctionIsLocal = False Then
                                If Not Me.ParserFunctions(Count).FunctionName = "Generate" Then
                                    MyRowsMdx = MyRowsMdx & Me.ParserFunctions(Count).FunctionName & "|(|"
                                End If
                            End If
                        Next
                    End If
                End If


            Case 1 ' Rows
                ' The rows axis continues the columns text, so it opens with a comma instead of
                ' SELECT. Its wrappers are otherwise the same as for axis 0.
                MyRowsMdx = MyRowsMdx + ",|"
                If IsNullableAxis = True Then
                    MyRowsMdx = MyRowsMdx + "NON EMPTY|"
                End If
                If mvarMemberPropertyFilterClause <> "" Then
                    MyRowsMdx = MyRowsMdx + "Filter|(|"
                End If

                If EnableDistinctMembers = True Then
                    MyRowsMdx = MyRowsMdx + "Distinct|(|"
                End If

                If Not Me.ParserFunctions Is Nothing Then
                    If Me.ParserFunctions.Count > 0 Then
                        For Count = Me.ParserFunctions.Count - 1 To 0 Step -1
                            If Me.ParserFunctions(Count).FunctionIsLocal = False Then
                                If Not Me.ParserFunctions(Count).FunctionName = "Generate" Then
                                    MyRowsMdx = MyRowsMdx & Me.ParserFunctions(Count).FunctionName & "|(|"
                                End If
                            End If
                        Next
                    End If
                End If

            ' The page axis only gets WHERE. The closing Select Case adds nothing for it, so
            ' Filter, Distinct, functions, NON EMPTY and ON AXIS never apply to it.
            Case 2 ' Pages
                MyRowsMdx = MyRowsMdx + "WHERE |"
        End Select

        '''''''''''''''''''''Generating Set''''''''''''''''''' 
        If UseGenerateFunction = True Then
            Dim Generate As String
            ' The Generate WITH clause is emptied whenever Generate is used, and this method never
            ' refills it.
            mvarGenerateWithClause = ""
            Dim MySelectedHeirCounts As Integer = mvarParserHeirarchies.AvailableCount
            ' With one available hierarchy no Generate is written even though the option is on.
            ' The set is the class-level command in braces, and CPHeirarchies is not consulted.
            If MySelectedHeirCounts = 1 Then
                MyRowsMdx = MyRowsMdx + "{|"
                MyRowsMdx = MyRowsMdx + GetHeirarchyCommand(mvarParserHeirarchies(0))
                MyRowsMdx = MyRowsMdx + "}|"
            ElseIf MySelectedHeirCounts = 2 Then
                ' Two hierarchies give Generate(first, second), where the second side is built
                ' with the first's UniqueName.
                MyRowsMdx = MyRowsMdx + "Generate|"
                MyRowsMdx = MyRowsMdx + "(|"
                Dim MyParentCPHeirarchy1 As CPHeirarchy = Nothing
                Dim MyParentCPHeirarchy2 As CPHeirarchy = Nothing
                ' The first side uses the hierarchy's own generate command only when CPHeirarchies
                ' has entries; otherwise it falls back to braces around the class-level command.
                ' The looked-up parent is passed on even if GetCPHierarchy returns Nothing.
                If (CPHeirarchies IsNot Nothing AndAlso CPHeirarchies.Count > 0) Then
                    MyParentCPHeirarchy1 = Me.GetCPHierarchy(mvarParserHeirarchies(0))
                    MyRowsMdx = MyRowsMdx & mvarParserHeirarchies(0).GetGenerateCommandWithoutSet(MyParentCPHeirarchy1)
                Else
                    MyRowsMdx = MyRowsMdx + "{|"
                    MyRowsMdx = MyRowsMdx + GetHeirarchyCommand(mvarParserHeirarchies(0))
                    MyRowsMdx = MyRowsMdx + "}|"
                End If
                MyRowsMdx = MyRowsMdx + ",|"
                ' Both arms make the same call. The only difference is that MyParentCPHeirarchy2
                ' stays Nothing when CPHeirarchies is empty.
                If (CPHeirarchies IsNot Nothing AndAlso CPHeirarchies.Count > 0) Then
                    MyParentCPHeirarchy2 = Me.GetCPHierarchy(mvarParserHeirarchies(1))
                    MyRowsMdx = MyRowsMdx & mvarParserHeirarchies(1).GetGenerateCommandWithoutSet(mvarParserHeirarchies(0).UniqueName, MyParentCPHeirarchy2)
                Else
                    MyRowsMdx = MyRowsMdx & mvarParserHeirarchies(1).GetGenerateCommandWithoutSet(mvarParserHeirarchies(0).UniqueName, MyParentCPHeirarchy2)
                End If
                MyRowsMdx = MyRowsMdx + ")|"
            ElseIf MySelectedHeirCounts > 2 Then
                ' The innermost Generate(h0,h1) is built in its own string so that the outer
                ' Generate openers can be written to MyRowsMdx before it.
                Generate = ""


                Generate = Generate + "Generate|"
                Generate = Generate + "(|"
                Dim MyParentCPHeirarchy1 As CPHeirarchy = Nothing
                Dim MyParentCPHeirarchy2 As CPHeirarchy = Nothing
                If (CPHeirarchies IsNot Nothing AndAlso CPHeirarchies.Count > 0) Then
                    MyParentCPHeirarchy1 = Me.GetCPHierarchy(mvarParserHeirarchies(0))
                    Generate = Generate & mvarParserHeirarchies(0).GetGenerateCommandWithoutSet(MyParentCPHeirarchy1)
                Else
                    Generate = Generate + "{|"
                    Generate = Generate + GetHeirarchyCommand(mvarParserHeirarchies(0))
                    Generate = Generate + "}|"
                End If
                Generate = Generate + ",|"
                If (CPHeirarchies IsNot Nothing AndAlso CPHeirarchies.Count > 0) Then
                    MyParentCPHeirarchy2 = Me.GetCPHierarchy(mvarParserHeirarchies(1))
                    Generate = Generate & mvarParserHeirarchies(1).GetGenerateCommandWithoutSet(mvarParserHeirarchies(0).UniqueName, MyParentCPHeirarchy2)
                Else
                    Generate = Generate & mvarParserHeirarchies(1).GetGenerateCommandWithoutSet(mvarParserHeirarchies(0).UniqueName, MyParentCPHeirarchy2)
                End If
                Generate = Generate + ")|"

                ' The branch is chosen by AvailableCount, and this test and both loops below go by
                ' AvailableCount too, so only the available hierarchies are nested. With four
                ' available the text becomes Generate(Generate( + Generate(h0,h1) + ,h2)
                ' + ,h3).
                Dim Count1 As Integer = mvarParserHeirarchies.AvailableCount - 3

                If Count1 >= 0 Then
                    ' Strings accumulates unique names, and each name is added before its own
                    ' call. The third hierarchy's call receives h0,h1,h2, and the fourth's
                    ' receives h0,h1,h2,h3.
                    Dim Strings As New CPStrings
                    Strings.Add(mvarParserHeirarchies(0).UniqueName)
                    Strings.Add(mvarParserHeirarchies(1).UniqueName)
                    ' This loop writes AvailableCount - 2 openers. The second loop writes exactly
                    ' one closing parenthesis per pass, so the count must match it.
                    For Count = 2 To mvarParserHeirarchies.AvailableCount - 1
                        MyRowsMdx = MyRowsMdx + "Generate|"
                        MyRowsMdx = MyRowsMdx + "(|"
                    Next
                    MyRowsMdx = MyRowsMdx & Generate
                    For Count = 2 To mvarParserHeirarchies.AvailableCount - 1
                        Strings.Add(mvarParserHeirarchies(Count).UniqueName)
                        MyRowsMdx = MyRowsMdx + ",|"
                        ' The parent is looked up for every added hierarchy, whether or not
                        ' CPHeirarchies has entries.
                        Dim MyParentCPHeirarchy As CPHeirarchy = Me.GetCPHierarchy(mvarParserHeirarchies(Count))
                        MyRowsMdx = MyRowsMdx & mvarParserHeirarchies(Count).GetGenerateCommandWithoutSet(Strings, MyParentCPHeirarchy)
                        MyRowsMdx = MyRowsMdx & ")|"
                    Next
                End If
            End If
        Else ' Not Generate
            ' Without Generate the hierarchies are combined with CrossJoin. For each side, a
            ' parent found through CPHeirarchies means the hierarchy's own
            ' GetHeirarchyCommand(parent) is used. Otherwise the class-level GetHeirarchyCommand
            ' is wrapped in braces.
            Dim MySelectedHeirCounts As Integer = mvarParserHeirarchies.AvailableCount
            If MySelectedHeirCounts = 1 Then
                ' With one hierarchy the set is that hierarchy alone, with no CrossJoin.
                If Not (CPHeirarchies Is Nothing) AndAlso (CPHeirarchies.Count > 0) Then
                    Dim MyParentCPHeirarchy As CPHeirarchy = Me.GetCPHierarchy(mvarParserHeirarchies(0))
                    If Not MyParentCPHeirarchy Is Nothing Then
                        MyRowsMdx = MyRowsMdx & mvarParserHeirarchies(0).GetHeirarchyCommand(MyParentCPHeirarchy)
                    Else
                        MyRowsMdx = MyRowsMdx + "{|" 'Heirarchy Opening
                        MyRowsMdx = MyRowsMdx + GetHeirarchyCommand(mvarParserHeirarchies(0))
                        MyRowsMdx = MyRowsMdx + "}|" 'Heirarchy Closing
                    End If
                Else
                    MyRowsMdx = MyRowsMdx + "{|" 'Heirarchy Opening
                    MyRowsMdx = MyRowsMdx + GetHeirarchyCommand(mvarParserHeirarchies(0))
                    MyRowsMdx = MyRowsMdx + "}|" 'Heirarchy Closing
                End If
            ElseIf MySelectedHeirCounts = 2 Then
                ' Two hierarchies give CrossJoin(h0, h1), with the same parent-or-braces choice
                ' applied to each side.
                MyRowsMdx = MyRowsMdx + "CrossJoin|"
                MyRowsMdx = MyRowsMdx + "(|"
                If Not (CPHeirarchies Is Nothing) AndAlso (CPHeirarchies.Count > 0) Then
                    Dim MyParentCPHeirarchy As CPHeirarchy = Me.GetCPHierarchy(mvarParserHeirarchies(0))
                    If Not MyParentCPHeirarchy Is Nothing Then
                        MyRowsMdx = MyRowsMdx & mvarParserHeirarchies(0).GetHeirarchyCommand(MyParentCPHeirarchy)
                    Else
                        MyRowsMdx = MyRowsMdx + "{|" 'Heirarchy Opening
                        MyRowsMdx = MyRowsMdx + GetHeirarchyCommand(mvarParserHeirarchies(0))
                        MyRowsMdx = MyRowsMdx + "}|" 'Heirarchy Closing
                    End If
                Else
                    MyRowsMdx = MyRowsMdx + "{|" 'Heirarchy Opening
                    MyRowsMdx = MyRowsMdx + GetHeirarchyCommand(mvarParserHeirarchies(0))
                    MyRowsMdx = MyRowsMdx + "}|" 'Heirarchy Closing
                End If
                MyRowsMdx = MyRowsMdx + ",|"
                If Not (CPHeirarchies Is Nothing) AndAlso (CPHeirarchies.Count > 0) Then
                    Dim MyParentCPHeirarchy As CPHeirarchy = Me.GetCPHierarchy(mvarParserHeirarchies(1))
                    If Not MyParentCPHeirarchy Is Nothing Then
                        MyRowsMdx = MyRowsMdx & mvarParserHeirarchies(1).GetHeirarchyCommand(MyParentCPHeirarchy)
                    Else
                        MyRowsMdx = MyRowsMdx + "{|" 'Heirarchy Opening
                        MyRowsMdx = MyRowsMdx + GetHeirarchyCommand(mvarParserHeirarchies(1))
                        MyRowsMdx = MyRowsMdx + "}|" 'Heirarchy Closing
                    End If
                Else
                    MyRowsMdx = MyRowsMdx + "{|" 'Heirarchy Opening
                    MyRowsMdx = MyRowsMdx + GetHeirarchyCommand(mvarParserHeirarchies(1))
                    MyRowsMdx = MyRowsMdx + "}|" 'Heirarchy Closing
                End If
                MyRowsMdx = MyRowsMdx + ")|"
            ElseIf MySelectedHeirCounts > 2 Then
                ' The innermost CrossJoin(h0,h1) is held apart so outer openers can precede it.
                ' With three available, and no parents, the result is
                ' CrossJoin|(|CrossJoin|(|{|h0}|,|{|h1}|)|,|{|h2}|)|.
                Dim CrossJoin As String = ""
                CrossJoin = CrossJoin + "CrossJoin|"
                CrossJoin = CrossJoin + "(|"
                If Not (CPHeirarchies Is Nothing) AndAlso (CPHeirarchies.Count > 0) Then
                    Dim MyParentCPHeirarchy As CPHeirarchy = Me.GetCPHierarchy(mvarParserHeirarchies(0))
                    If Not MyParentCPHeirarchy Is Nothing Then
                        CrossJoin = CrossJoin & mvarParserHeirarchies(0).GetHeirarchyCommand(MyParentCPHeirarchy)
                    Else
                        CrossJoin = CrossJoin + "{|" 'Heirarchy Opening
                        CrossJoin = CrossJoin + GetHeirarchyCommand(mvarParserHeirarchies(0))
                        CrossJoin = CrossJoin + "}|" 'Heirarchy Closing
                    End If
                Else
                    CrossJoin = CrossJoin + "{|" 'Heirarchy Opening
                    CrossJoin = CrossJoin + GetHeirarchyCommand(mvarParserHeirarchies(0))
                    CrossJoin = CrossJoin + "}|" 'Heirarchy Closing
                End If

                CrossJoin = CrossJoin + ",|"
                If Not (CPHeirarchies Is Nothing) AndAlso (CPHeirarchies.Count > 0) Then
                    Dim MyParentCPHeirarchy As CPHeirarchy = Me.GetCPHierarchy(mvarParserHeirarchies(1))
                    If Not MyParentCPHeirarchy Is Nothing Then
                        CrossJoin = CrossJoin & mvarParserHeirarchies(1).GetHeirarchyCommand(MyParentCPHeirarchy)
                    Else
                        CrossJoin = CrossJoin + "{|" 'Heirarchy Opening
                        CrossJoin = CrossJoin + GetHeirarchyCommand(mvarParserHeirarchies(1))
                        CrossJoin = CrossJoin + "}|" 'Heirarchy Closing
                    End If
                Else
                    CrossJoin = CrossJoin + "{|" 'Heirarchy Opening
                    CrossJoin = CrossJoin + GetHeirarchyCommand(mvarParserHeirarchies(1))
                    CrossJoin = CrossJoin + "}|" 'Heirarchy Closing
                End If

                CrossJoin = CrossJoin + ")|"

                ' As in the Generate branch, the test and loops go by AvailableCount, as the branch
                ' was picked by AvailableCount.
                Dim Count1 As Integer = mvarParserHeirarchies.AvailableCount - 3

                ' AvailableCount is above 2 in this branch, so Count1 is at least 0 and this block
                ' always runs.
                If Count1 >= 0 Then

                    For Count = 2 To mvarParserHeirarchies.AvailableCount - 1
                        MyRowsMdx = MyRowsMdx + "CrossJoin|"
                        MyRowsMdx = MyRowsMdx + "(|"
                    Next
                    MyRowsMdx = MyRowsMdx & CrossJoin


                    ' Each further hierarchy is appended after a comma and then closes one of the
                    ' openers written above.
                    For Count = 2 To mvarParserHeirarchies.AvailableCount - 1
                        MyRowsMdx = MyRowsMdx + ",|"
                        If Not (CPHeirarchies Is Nothing) AndAlso (CPHeirarchies.Count > 0) Then
                            Dim MyParentCPHeirarchy As CPHeirarchy = Me.GetCPHierarchy(mvarParserHeirarchies(Count))
                            If Not MyParentCPHeirarchy Is Nothing Then
                                MyRowsMdx = MyRowsMdx & mvarParserHeirarchies(Count).GetHeirarchyCommand(MyParentCPHeirarchy)
                            Else
                                MyRowsMdx = MyRowsMdx + "{|" 'Heirarchy Opening
                                MyRowsMdx = MyRowsMdx + GetHeirarchyCommand(mvarParserHeirarchies(Count))
                                MyRowsMdx = MyRowsMdx + "}|" 'Heirarchy Closing
                            End If
                        Else
                            MyRowsMdx = MyRowsMdx + "{|" 'Heirarchy Opening
                            MyRowsMdx = MyRowsMdx + GetHeirarchyCommand(mvarParserHeirarchies(Count))
                            MyRowsMdx = MyRowsMdx + "}|" 'Heirarchy Closing
                        End If
                        MyRowsMdx = MyRowsMdx + ")|"
                    Next
                End If
            End If
        End If
        '''''''''''''''''''''End Generating Set'''''''''''''''''''' 


        Select Case AxisIndex
            Case -1
                ' Undefined
            Case 0

                ' The text is run through GetSetFunctionsMDX whenever ParserFunctions exists, even
                ' if it is empty, and the result replaces the whole text. No closing parenthesis
                ' for the function openers is written in this method.
                If Not (Me.ParserFunctions Is Nothing) Then
                    MyRowsMdx = GetSetFunctionsMDX(MyRowsMdx)
                End If
                ' Distinct was opened inside Filter, so it is closed before Filter.
                If EnableDistinctMembers = True Then
                    MyRowsMdx = MyRowsMdx + "|)|"
                End If

                ' Filter takes the property condition as its second argument. No pipe follows the
                ' closing parenthesis, so with condition X the tail reads , |X|)ON AXIS(0) |.
                If mvarMemberPropertyFilterClause <> "" Then
                    MyRowsMdx = MyRowsMdx + ", |"
                    MyRowsMdx = MyRowsMdx & mvarMemberPropertyFilterClause & "|)"
                End If

                ' The member property clause is appended verbatim, with no separator added before
                ' or after it.
                If mvarMemberPropertyClause <> "" Then
                    MyRowsMdx = MyRowsMdx + mvarMemberPropertyClause
                End If
                ' The axis number is written literally. For axis 0, with NON EMPTY on, one
                ' hierarchy, no Generate and nothing else set, the text is SELECT |NON
                ' EMPTY|{|cmd}|ON AXIS(0) |.
                MyRowsMdx = MyRowsMdx + "ON AXIS(0) |"

            ' The rows closing mirrors axis 0 step for step, ending with ON AXIS(1).
            Case 1

                If Not (Me.ParserFunctions Is Nothing) Then
                    MyRowsMdx = Me.GetSetFunctionsMDX(MyRowsMdx)
                End If
                If EnableDistinctMembers = True Then
                    MyRowsMdx = MyRowsMdx + "|)|"
                End If

                If mvarMemberPropertyFilterClause <> "" Then
                    MyRowsMdx = MyRowsMdx + ", |"
                    MyRowsMdx = MyRowsMdx & mvarMemberPropertyFilterClause & "|)"
                End If

                If mvarMemberPropertyClause <> "" Then
                    MyRowsMdx = MyRowsMdx + mvarMemberPropertyClause
                End If
                MyRowsMdx = MyRowsMdx + "ON AXIS(1) |"

            ' Pages and the undefined axis add nothing after the set.
            Case 2
        End Select


        ' This is the only place the result is stored. Each call overwrites the previous value, so
        ' text built for one axis replaces text built for another.
        mvarSelectClause = OptimizeMdxCommand(MyRowsMdx)

        IsDoneOK = True
        Return IsDoneOK

    End Function 'PrepareMdxCommand

    ''' <summary>
    ''' This routine follows the same pipeline as PrepareMdxCommand, with two differences. Its
    ''' fallback sets use GetHeirarchyCommand_Pivot, and its non-Generate path writes only the first
    ''' available hierarchy. It does not test IsPivotTable itself, and MyTupleExpression is not
    ''' read.
    ''' </summary>
    Private Function PrepareMdxCommand_Pivot(Optional ByVal AxisIndex As ParserAxisIndex = ParserAxisIndex.AxisIndexUndefined, Optional ByVal MyTupleExpression As String = "") As Boolean
        ''''''''''''''''''''' Prepare Mdx Command''''''''''''''''''' 


        Dim Count As Integer
        Dim IsDoneOK As Boolean = False
        ' As in PrepareMdxCommand, the axis is recorded before any early exit.
        ParserAxisIndex = AxisIndex


#Enable Warning BC42105 ' Function doesn't return a value on all code paths
#Disable Warning BC42105 ' Function doesn't return a value on all code paths

        ' Extraction is the same two-way choice as in PrepareMdxCommand and runs on every call.
        If ShowConnectedHeirarchiesOnly = True Then
            ExtractHeirarchies()
            ExtractMembers()
        Else
            ExtractHeirarchies_CheckBoxes()
            ExtractMembers()
        End If

        ' Exit Function here returns False and leaves mvarSelectClause unassigned by this routine.
        If mvarParserHeirarchies Is Nothing Then
            Exit Function
        End If

        If mvarParserHeirarchies.Count <= 0 Then
            Exit Function
        End If


        If mvarParserHeirarchies.AvailableCount <= 0 Then
            Exit Function
        End If

        Dim MyRowsMdx As String = ""

        ' The axis openers are identical to those in PrepareMdxCommand, including the reversed
        ' function order and the comma that starts axis 1.
        Select Case AxisIndex
            Case -1
                ' Undefined
            Case 0 ' Columns
                MyRowsMdx = MyRowsMdx + "SELECT |"
                If IsNullableAxis = True Then
                    MyRowsMdx = MyRowsMdx + "NON EMPTY|"
                End If

                If mvarMemberPropertyFilterClause <> "" Then
                    MyRowsMdx = MyRowsMdx + "Filter|(|"
                End If

                If EnableDistinctMembers = True Then
                    MyRowsMdx = MyRowsMdx + "Distinct|(|"
                End If

                If Not Me.ParserFunctions Is Nothing Then
                    If Me.ParserFunctions.Count > 0 Then
                        For Count = Me.ParserFunctions.Count - 1 To 0 Step -1
                            If Me.ParserFunctions(Count).FunctionIsLocal = False Then
                                If Not Me.ParserFunctions(Count).FunctionName = "Generate" Then
                                    MyRowsMdx = MyRowsMdx & Me.ParserFunctions(Count).FunctionName & "|(|"
                                End If
                            End If
                        Next
                    End If
                End If

            Case 1 ' Rows
                MyRowsMdx = MyRowsMdx + ",|"
                If IsNullableAxis = True Then
                    MyRowsMdx = MyRowsMdx + "NON EMPTY|"
                End If
                If mvarMemberPropertyFilterClause <> "" Then
                    MyRowsMdx = MyRowsMdx + "Filter|(|"
                End If

                If EnableDistinctMembers = True Then
                    MyRowsMdx = MyRowsMdx + "Distinct|(|"
                End If

                If Not Me.ParserFunctions Is Nothing Then
                    If Me.ParserFunctions.Count > 0 Then
                        For Count = Me.ParserFunctions.Count - 1 To 0 Step -1
                            If Me.ParserFunctions(Count).FunctionIsLocal = False Then
                                If Not Me.ParserFunctions(Count).FunctionName = "Generate" Then
                                    MyRowsMdx = MyRowsMdx & Me.ParserFunctions(Count).FunctionName & "|(|"
                                End If
                            End If
                        Next
                    End If
                End If

            Case 2 ' Pages
                ' As before, the page axis gets only WHERE and no wrappers.
                MyRowsMdx = MyRowsMdx + "WHERE |"
        End Select

        '''''''''''''''''''''Generating Set''''''''''''''''''' 
        If UseGenerateFunction = True Then
            Dim Generate As String
            ' The Generate WITH clause is emptied here as well and is not rebuilt.
            mvarGenerateWithClause = ""
            Dim MySelectedHeirCounts As Integer = mvarParserHeirarchies.AvailableCount
            ' With one hierarchy the set is the braced GetHeirarchyCommand_Pivot text, not
            ' Generate.
            If MySelectedHeirCounts = 1 Then
                MyRowsMdx = MyRowsMdx + "{|"
                MyRowsMdx = MyRowsMdx + GetHeirarchyCommand_Pivot(mvarParserHeirarchies(0))
                MyRowsMdx = MyRowsMdx + "}|"
            ElseIf MySelectedHeirCounts = 2 Then
                ' Two hierarchies give Generate(h0, h1). Only the fallback for h0 differs from
                ' PrepareMdxCommand.
                MyRowsMdx = MyRowsMdx + "Generate|"
                MyRowsMdx = MyRowsMdx + "(|"
                Dim MyParentCPHeirarchy1 As CPHeirarchy = Nothing
                Dim MyParentCPHeirarchy2 As CPHeirarchy = Nothing
                If (CPHeirarchies IsNot Nothing AndAlso CPHeirarchies.Count > 0) Then
                    MyParentCPHeirarchy1 = Me.GetCPHierarchy(mvarParserHeirarchies(0))
                    MyRowsMdx = MyRowsMdx & mvarParserHeirarchies(0).GetGenerateCommandWithoutSet(MyParentCPHeirarchy1)
                Else
                    MyRowsMdx = MyRowsMdx + "{|"
                    MyRowsMdx = MyRowsMdx + GetHeirarchyCommand_Pivot(mvarParserHeirarchies(0))
                    MyRowsMdx = MyRowsMdx + "}|"
                End If
                MyRowsMdx = MyRowsMdx + ",|"
                If (CPHeirarchies IsNot Nothing AndAlso CPHeirarchies.Count > 0) Then
                    MyParentCPHeirarchy2 = Me.GetCPHierarchy(mvarParserHeirarchies(1))
                    MyRowsMdx = MyRowsMdx & mvarParserHeirarchies(1).GetGenerateCommandWithoutSet(mvarParserHeirarchies(0).UniqueName, MyParentCPHeirarchy2)
                Else
                    MyRowsMdx = MyRowsMdx & mvarParserHeirarchies(1).GetGenerateCommandWithoutSet(mvarParserHeirarchies(0).UniqueName, MyParentCPHeirarchy2)
                End If
                MyRowsMdx = MyRowsMdx + ")|"
            ElseIf MySelectedHeirCounts > 2 Then
                ' The innermost Generate(h0,h1) is kept apart so the outer openers can be written
                ' first.
                Generate = ""


                Generate = Generate + "Generate|"
                Generate = Generate + "(|"
                Dim MyParentCPHeirarchy1 As CPHeirarchy = Nothing
                Dim MyParentCPHeirarchy2 As CPHeirarchy = Nothing
                If (CPHeirarchies IsNot Nothing AndAlso CPHeirarchies.Count > 0) Then
                    MyParentCPHeirarchy1 = Me.GetCPHierarchy(mvarParserHeirarchies(0))
                    Generate = Generate & mvarParserHeirarchies(0).GetGenerateCommandWithoutSet(MyParentCPHeirarchy1)
                Else
                    Generate = Generate + "{|"
                    Generate = Generate + GetHeirarchyCommand_Pivot(mvarParserHeirarchies(0))
                    Generate = Generate + "}|"
                End If
                Generate = Generate + ",|"
                If (CPHeirarchies IsNot Nothing AndAlso CPHeirarchies.Count > 0) Then
                    MyParentCPHeirarchy2 = Me.GetCPHierarchy(mvarParserHeirarchies(1))
                    Generate = Generate & mvarParserHeirarchies(1).GetGenerateCommandWithoutSet(mvarParserHeirarchies(0).UniqueName, MyParentCPHeirarchy2)
                Else
                    Generate = Generate & mvarParserHeirarchies(1).GetGenerateCommandWithoutSet(mvarParserHeirarchies(0).UniqueName, MyParentCPHeirarchy2)
                End If
                Generate = Generate + ")|"

                ' This is the same nesting as in PrepareMdxCommand. With four available the text is
                ' Generate(Generate( + Generate(h0,h1) + ,h2) + ,h3).
                Dim Count1 As Integer = mvarParserHeirarchies.AvailableCount - 3

                If Count1 >= 0 Then
                    ' Names accumulate as in PrepareMdxCommand. Each added hierarchy's call sees
                    ' all unique names up to and including its own.
                    Dim Strings As New CPStrings
                    Strings.Add(mvarParserHeirarchies(0).UniqueName)
                    Strings.Add(mvarParserHeirarchies(1).UniqueName)
                    ' This loop writes AvailableCount - 2 openers, one for each pass of the
                    ' closing loop below.
                    For Count = 2 To mvarParserHeirarchies.AvailableCount - 1
                        MyRowsMdx = MyRowsMdx + "Generate|"
                        MyRowsMdx = MyRowsMdx + "(|"
                    Next
                    MyRowsMdx = MyRowsMdx & Generate
                    For Count = 2 To mvarParserHeirarchies.AvailableCount - 1
                        Strings.Add(mvarParserHeirarchies(Count).UniqueName)
                        MyRowsMdx = MyRowsMdx + ",|"
                        Dim MyParentCPHeirarchy As CPHeirarchy = Me.GetCPHierarchy(mvarParserHeirarchies(Count))
                        MyRowsMdx = MyRowsMdx & mvarParserHeirarchies(Count).GetGenerateCommandWithoutSet(Strings, MyParentCPHeirarchy)
                        MyRowsMdx = MyRowsMdx + ")|"
                    Next
                End If
            End If
        Else ' Not Generate
            ' Without Generate this routine never writes CrossJoin. Only hierarchy 0 is placed in
            ' the set.
            Dim MySelectedHeirCounts As Integer = mvarParserHeirarchies.AvailableCount
            If MySelectedHeirCounts = 1 Then
                If Not (CPHeirarchies Is Nothing) AndAlso (CPHeirarchies.Count > 0) Then
                    Dim MyParentCPHeirarchy As CPHeirarchy = Me.GetCPHierarchy(mvarParserHeirarchies(0))
                    If Not MyParentCPHeirarchy Is Nothing Then
                        MyRowsMdx = MyRowsMdx & mvarParserHeirarchies(0).GetHeirarchyCommand(MyParentCPHeirarchy)
                    Else
                        MyRowsMdx = MyRowsMdx + "{|" 'Heirarchy Opening
                        MyRowsMdx = MyRowsMdx + GetHeirarchyCommand_Pivot(mvarParserHeirarchies(0))
                        MyRowsMdx = MyRowsMdx + "}|" 'Heirarchy Closing
                    End If
                Else
                    MyRowsMdx = MyRowsMdx + "{|" 'Heirarchy Opening
                    MyRowsMdx = MyRowsMdx + GetHeirarchyCommand_Pivot(mvarParserHeirarchies(0))
                    MyRowsMdx = MyRowsMdx + "}|" 'Heirarchy Closing
                End If
            ElseIf MySelectedHeirCounts = 2 Then
                ' With two available hierarchies only the first is written, and the second does
                ' not appear in the text.
                If Not (CPHeirarchies Is Nothing) AndAlso (CPHeirarchies.Count > 0) Then
                    Dim MyParentCPHeirarchy As CPHeirarchy = Me.GetCPHierarchy(mvarParserHeirarchies(0))
                    If Not MyParentCPHeirarchy Is Nothing Then
                        MyRowsMdx = MyRowsMdx & mvarParserHeirarchies(0).GetHeirarchyCommand(MyParentCPHeirarchy)
                    Else
                        MyRowsMdx = MyRowsMdx + "{|" 'Heirarchy Opening
                        MyRowsMdx = MyRowsMdx + GetHeirarchyCommand_Pivot(mvarParserHeirarchies(0))
                        MyRowsMdx = MyRowsMdx + "}|" 'Heirarchy Closing
                    End If
                Else
                    MyRowsMdx = MyRowsMdx + "{|" 'Heirarchy Opening
                    MyRowsMdx = MyRowsMdx + GetHeirarchyCommand_Pivot(mvarParserHeirarchies(0))
                    MyRowsMdx = MyRowsMdx + "}|" 'Heirarchy Closing
                End If
            ElseIf MySelectedHeirCounts > 2 Then

                ' With more than two available, again only the first hierarchy is written.
                If Not (CPHeirarchies Is Nothing) AndAlso (CPHeirarchies.Count > 0) Then
                    Dim MyParentCPHeirarchy As CPHeirarchy = Me.GetCPHierarchy(mvarParserHeirarchies(0))
                    If Not MyParentCPHeirarchy Is Nothing Then
                        MyRowsMdx = MyRowsMdx & mvarParserHeirarchies(0).GetHeirarchyCommand(MyParentCPHeirarchy)
                    Else
                        MyRowsMdx = MyRowsMdx + "{|" 'Heirarchy Opening
                        MyRowsMdx = MyRowsMdx + GetHeirarchyCommand_Pivot(mvarParserHeirarchies(0))
                        MyRowsMdx = MyRowsMdx + "}|" 'Heirarchy Closing
                    End If
                Else
                    MyRowsMdx = MyRowsMdx + "{|" 'Heirarchy Opening
                    MyRowsMdx = MyRowsMdx + GetHeirarchyCommand_Pivot(mvarParserHeirarchies(0))
                    MyRowsMdx = MyRowsMdx + "}|" 'Heirarchy Closing
                End If

            End If
        End If
        '''''''''''''''''''''End Generating Set'''''''''''''''''''' 


        Select Case AxisIndex
            Case -1
                ' Undefined
            Case 0

                ' The closing section matches PrepareMdxCommand. GetSetFunctionsMDX replaces the
                ' text, then Distinct closes, then Filter with its condition, then the property
                ' clause and ON AXIS(0).
                If Not (Me.ParserFunctions Is Nothing) Then
                    MyRowsMdx = GetSetFunctionsMDX(MyRowsMdx)
                End If
                If EnableDistinctMembers = True Then
                    MyRowsMdx = MyRowsMdx + "|)|"
                End If

                If mvarMemberPropertyFilterClause <> "" Then
                    MyRowsMdx = MyRowsMdx + ", |"
                    MyRowsMdx = MyRowsMdx & mvarMemberPropertyFilterClause & "|)"
                End If

                If mvarMemberPropertyClause <> "" Then
                    MyRowsMdx = MyRowsMdx + mvarMemberPropertyClause
                End If
                MyRowsMdx = MyRowsMdx + "ON AXIS(0) |"

            Case 1

                ' Rows closing uses the same order, ending with ON AXIS(1).
                If Not (Me.ParserFunctions Is Nothing) Then
                    MyRowsMdx = Me.GetSetFunctionsMDX(MyRowsMdx)
                End If
                If EnableDistinctMembers = True Then
                    MyRowsMdx = MyRowsMdx + "|)|"
                End If

                If mvarMemberPropertyFilterClause <> "" Then
                    MyRowsMdx = MyRowsMdx + ", |"
                    MyRowsMdx = MyRowsMdx & mvarMemberPropertyFilterClause & "|)"
                End If

                If mvarMemberPropertyClause <> "" Then
                    MyRowsMdx = MyRowsMdx + mvarMemberPropertyClause
                End If
                MyRowsMdx = MyRowsMdx + "ON AXIS(1) |"

            ' Pages and the undefined axis get nothing after the set.
            Case 2
        End Select


        ' As in PrepareMdxCommand, each call overwrites the stored select clause with the
        ' optimized text.
        mvarSelectClause = OptimizeMdxCommand(MyRowsMdx)

        IsDoneOK = True
        Return IsDoneOK

    End Function 'PrepareMdxCommand_Pivot


#End Region 'PrepareMdxCommand

#End Region 'Public Methods.

End Class
