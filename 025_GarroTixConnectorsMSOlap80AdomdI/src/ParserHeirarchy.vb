' Turns one hierarchy's parsed members into the pieces of an MDX query, and follows each piece
' with a "|" marker. GetHeirarchyCommand joins the members' own MDX into a brace-wrapped set.
' Expression exposes that set, and WithSetExpression declares it as a named SET under SetName. The
' Generate and NonEmptyCrossJoin builders place either that set name or the inline set next to
' other hierarchies' CurrentMember references, inside nested CrossJoin or flat NonEmptyCrossjoin
' calls. Each builder returns empty when there are no members, and a given CPHeirarchy with inner
' functions rewrites a non-empty result through its GetFunctionMdx. SetName is generated once and
' cached, so the declared set and every reference to it share one name.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Strings
Imports GarroTix.Strings.GuidHelper
Public Class ParserHeirarchy
    ''' <summary>
    ''' Name passed to the constructor. It is compared with each entry of a hierarchy name list to
    ''' find this hierarchy's position, and SetName is derived from it.
    ''' </summary>
    Private mvarUniqueName As String
    ''' <summary>
    ''' Members whose MDX GetHeirarchyCommand joins. Every builder checks this collection first and
    ''' returns an empty string when it is Nothing or has no items.
    ''' </summary>
    Private mvarParserMembers As ParserMembers
    ''' <summary>
    ''' Levels of the hierarchy. ArrangeLevels replaces this with a new, depth-ordered collection
    ''' whenever there are two or more levels.
    ''' </summary>
    Private mvarParserLevels As ParserLevels
    ''' <summary>
    ''' Stays Nothing until SetName is first read. That read fills it, and later reads return the
    ''' same text.
    ''' </summary>
    Private mvarSetName As String
    ''' <summary>
    ''' Hierarchies start out included, while IsMeasure and IsTime start false.
    ''' </summary>
    Private mvarIncluded As Boolean = True
    Private mvarIsMeasure As Boolean = False
    Private mvarIsTime As Boolean = False
    ''' <summary>
    ''' Starts as an empty string rather than Nothing, so reading SubTotalSetName before it is set
    ''' yields a string.
    ''' </summary>
    Private mvarSubTotalSetName As String = String.Empty

    Public Property IsIncluded() As Boolean
        Get
            IsIncluded = mvarIncluded
        End Get
        Set(ByVal value As Boolean)
            mvarIncluded = value
        End Set
    End Property

    Public Property IsMeasure() As Boolean
        Get
            IsMeasure = mvarIsMeasure
        End Get
        Set(ByVal value As Boolean)
            mvarIsMeasure = value
        End Set
    End Property

    Public Property IsTime() As Boolean
        Get
            IsTime = mvarIsTime
        End Get
        Set(ByVal value As Boolean)
            mvarIsTime = value
        End Set
    End Property
    ''' <summary>
    ''' Both collections start empty, so until members are added every command builder returns an
    ''' empty string.
    ''' </summary>
    Public Sub New(ByVal MyUniqueName As String)
        mvarUniqueName = MyUniqueName
        mvarParserLevels = New ParserLevels
        mvarParserMembers = New ParserMembers
    End Sub
    Public ReadOnly Property UniqueName() As String
        Get
            UniqueName = mvarUniqueName
        End Get
    End Property
    ''' <summary>
    ''' Returns the current collection object. ArrangeLevels swaps in a new object, so a reference
    ''' taken before that call keeps the old order.
    ''' </summary>
    Public ReadOnly Property ParserLevels() As ParserLevels
        Get
            ParserLevels = mvarParserLevels
        End Get
    End Property
    Public ReadOnly Property ParserMembers() As ParserMembers
        Get
            ParserMembers = mvarParserMembers
        End Get
    End Property

    ''' <summary>
    ''' Reorders the levels by ascending LevelDepth. It copies the depths into an array and sorts
    ''' the array. It then looks each depth up again with GetLevelByDepth and adds the results to a
    ''' fresh collection in that order.
    ''' </summary>
    Friend Sub ArrangeLevels()

        Dim i As Integer, j As Integer, lngTemp As Integer
        Dim lngArray() As Integer
        Dim objTempLevels As ParserLevels
        Dim objTempLevel As ParserLevel

        If mvarParserLevels Is Nothing Then Exit Sub
        If mvarParserLevels.Count <= 0 Then Exit Sub
        ' Zero or one level cannot change order, so the collection is left untouched.
        If mvarParserLevels.Count <= 1 Then Exit Sub
        ReDim lngArray(mvarParserLevels.Count - 1)

        For i = 0 To mvarParserLevels.Count - 1
            lngArray(i) = mvarParserLevels.Item(i).LevelDepth
        Next

        ' Exchange sort: each position i is compared with every later position and swapped when
        ' larger. Depths 3,1,2 become 1,3,2 on i=0 and then 1,2,3 on i=1.
        For i = lngArray.GetLowerBound(0) To lngArray.GetUpperBound(0) - 1
            For j = i + 1 To lngArray.GetUpperBound(0)
                If lngArray(i) > lngArray(j) Then
                    lngTemp = lngArray(i)
                    lngArray(i) = lngArray(j)
                    lngArray(j) = lngTemp
                End If
            Next j
        Next i

        ' The levels are rebuilt rather than moved in place. A depth whose lookup returns Nothing
        ' is left out of the new collection.
        objTempLevels = New ParserLevels

        For i = lngArray.GetLowerBound(0) To lngArray.GetUpperBound(0)
            objTempLevel = mvarParserLevels.GetLevelByDepth(lngArray(i))
            If Not objTempLevel Is Nothing Then
                objTempLevels.Add(objTempLevel)
            End If
        Next

        ' objTempLevels was just created, so this test always passes and the rebuilt collection
        ' always replaces the old one.
        If Not objTempLevels Is Nothing Then
            mvarParserLevels = objTempLevels
        End If

    End Sub

    ''' <summary>
    ''' Builds this hierarchy's member set. Members' MDX texts are joined in collection order. The
    ''' joined text is then either passed through the optional CPHeirarchy's inner functions or
    ''' wrapped in braces.
    ''' </summary>
    Friend Function GetHeirarchyCommand(Optional ByRef MyCPHeirarchy As CPHeirarchy = Nothing) As String
        Dim objTempMember As ParserMember
        Dim strDummy As String
        Dim MyTempHeirarchy As String = ""
        If Me.ParserMembers Is Nothing Then
            Return MyTempHeirarchy
        End If
        If Me.ParserMembers.Count <= 0 Then
            Return MyTempHeirarchy
        End If
        ' Separators go only between members, so members giving A and B produce "A ,|B" from this
        ' loop.
        For Each objTempMember In Me.ParserMembers
            If MyTempHeirarchy <> "" Then
                MyTempHeirarchy += " ,|"
            End If
            MyTempHeirarchy += objTempMember.GetMdxCommand
        Next
        ' The trailing marker turns "A ,|B" into "A ,|B|", which is the form passed to
        ' GetFunctionMdx or wrapped below.
        If MyTempHeirarchy <> "" Then
            MyTempHeirarchy += "|"
        End If
        ' The function path runs only when a CPHeirarchy is passed, it has at least one inner
        ' function and the list is non-empty. An empty result from GetFunctionMdx falls through to
        ' the plain braced form.
        If Not MyCPHeirarchy Is Nothing Then
            If MyCPHeirarchy.CPInnerFunctions.Count > 0 Then
                If MyTempHeirarchy = "" Then
                    'nothing to do
                Else
                    strDummy = ""
                    ' GetFunctionMdx hands the member list to each inner function as a set. A
                    ' non-empty result is returned as it is, and the braces below are never added.
                    strDummy = MyCPHeirarchy.GetFunctionMdx(MyTempHeirarchy)
                    If strDummy <> "" Then
                        GetHeirarchyCommand = strDummy
                        Exit Function
                    Else
                        'nothing to do
                    End If
                End If
            Else
                'nothing to do
            End If
        End If
        ' Continuing the example, "A ,|B|" becomes "{|A ,|B||}". Expression and WithSetExpression
        ' call this method with no CPHeirarchy, so they always get this braced form.
        If MyTempHeirarchy <> "" Then
            MyTempHeirarchy = "{|" + MyTempHeirarchy + "|}"
        End If
        GetHeirarchyCommand = MyTempHeirarchy
    End Function
    ''' <summary>
    ''' Refers to the set by name rather than by its members, and returns "[SetName]|" when no inner
    ''' function applies. Because SetName is cached, the name matches the one WithSetExpression
    ''' declares.
    ''' </summary>
    Friend Function GetGenerateCommand(ByVal MyCPHeirarchy As CPHeirarchy) As String
        Dim strDummy As String
        GetGenerateCommand = ""
        If Me.ParserMembers Is Nothing Then
            Exit Function
        End If
        If Me.ParserMembers.Count <= 0 Then
            Exit Function
        End If
        ' Reading SetName here generates and caches the name if nothing has read it yet.
        GetGenerateCommand = GetGenerateCommand + "[" + SetName + "]|"
        If Not MyCPHeirarchy Is Nothing Then
            If MyCPHeirarchy.CPInnerFunctions.Count > 0 Then
                If GetGenerateCommand = "" Then
                    'nothin to do
                Else
                    strDummy = ""
                    strDummy = MyCPHeirarchy.GetFunctionMdx(GetGenerateCommand)
                    If strDummy <> "" Then
                        GetGenerateCommand = strDummy
                        Exit Function
                    Else
                        'nothing to do
                    End If
                End If
            Else
                'nothing to do
            End If
        End If
    End Function
    'this function will return the heir. names without the set name
    Friend Function GetGenerateCommandWithoutSet(ByVal MyCPHeirarchy As CPHeirarchy) As String
        Dim strDummy As String
        GetGenerateCommandWithoutSet = ""
        If Me.ParserMembers Is Nothing Then
            Exit Function
        End If
        If Me.ParserMembers.Count <= 0 Then
            Exit Function
        End If
        ' Inlines Expression, the braced member list, where GetGenerateCommand(CPHeirarchy) uses
        ' the bracketed set name. The inner-function step is the same.
        GetGenerateCommandWithoutSet = GetGenerateCommandWithoutSet + Me.Expression
        If Not MyCPHeirarchy Is Nothing Then
            If MyCPHeirarchy.CPInnerFunctions.Count > 0 Then
                If GetGenerateCommandWithoutSet = "" Then
                    'nothin to do
                Else
                    strDummy = ""
                    strDummy = MyCPHeirarchy.GetFunctionMdx(GetGenerateCommandWithoutSet)
                    If strDummy <> "" Then
                        GetGenerateCommandWithoutSet = strDummy
                        Exit Function
                    Else
                        'nothing to do
                    End If
                End If
            Else
                'nothing to do
            End If
        End If
    End Function
    ''' <summary>
    ''' Pairs the current member of the named hierarchy with this hierarchy's inline set. For
    ''' MyUniqueName "[H]" and members A, B the text is "CrossJoin|(|{|[H].CurrentMember|}|,|{|A
    ''' ,|B||}|)|" before any inner function is applied.
    ''' </summary>
    Friend Function GetGenerateCommandWithoutSet(ByVal MyUniqueName As String, ByVal MyCPHeirarchy2 As CPHeirarchy) As String
        Dim strDummy As String
        GetGenerateCommandWithoutSet = ""
        If Me.ParserMembers Is Nothing Then
            Exit Function
        End If
        If Me.ParserMembers.Count <= 0 Then
            Exit Function
        End If

        GetGenerateCommandWithoutSet = GetGenerateCommandWithoutSet + "CrossJoin|"
        GetGenerateCommandWithoutSet = GetGenerateCommandWithoutSet + "(|"
        GetGenerateCommandWithoutSet = GetGenerateCommandWithoutSet + "{|"
        GetGenerateCommandWithoutSet = GetGenerateCommandWithoutSet + MyUniqueName + ".CurrentMember|"
        GetGenerateCommandWithoutSet = GetGenerateCommandWithoutSet + "}|"
        GetGenerateCommandWithoutSet = GetGenerateCommandWithoutSet + ",|"
        GetGenerateCommandWithoutSet = GetGenerateCommandWithoutSet + Me.Expression + "|"
        GetGenerateCommandWithoutSet = GetGenerateCommandWithoutSet + ")|"

        If Not MyCPHeirarchy2 Is Nothing Then
            If MyCPHeirarchy2.CPInnerFunctions.Count > 0 Then
                If GetGenerateCommandWithoutSet = "" Then
                    'nothin to do
                Else
                    strDummy = ""
                    strDummy = MyCPHeirarchy2.GetFunctionMdx(GetGenerateCommandWithoutSet)
                    If strDummy <> "" Then
                        GetGenerateCommandWithoutSet = strDummy
                        Exit Function
                    Else
                        'nothing to do
                    End If
                End If
            Else
                'nothing to do
            End If
        End If

    End Function
    ''' <summary>
    ''' Builds a nested CrossJoin over every hierarchy in MyCPHeirarchies, in list order. The
    ''' position whose name equals UniqueName gets the inline set, and every other position gets a
    ''' one-member CurrentMember set.
    ''' </summary>
    Friend Function GetGenerateCommandWithoutSet(ByVal MyCPHeirarchies As CPStrings, ByVal MyCPHeirarchy As CPHeirarchy) As String
        Dim iCPHeirarchies As Integer
        Dim strTemp As String
        Dim i As Integer

        GetGenerateCommandWithoutSet = ""
        If Me.ParserMembers Is Nothing Then
            Exit Function
        End If
        If Me.ParserMembers.Count <= 0 Then
            Exit Function
        End If
        If MyCPHeirarchies Is Nothing Then
            Exit Function
        End If
        If MyCPHeirarchies.Count <= 0 Then
            Exit Function
        End If
        iCPHeirarchies = MyCPHeirarchies.Count
        ' Lists of one or two names produce no text here, so the result stays empty and the
        ' inner-function step below is skipped.
        If iCPHeirarchies = 1 Then
            'nothing  to do . this case never happens
        ElseIf iCPHeirarchies = 2 Then
        ElseIf iCPHeirarchies > 2 Then
            strTemp = ""
            strTemp = strTemp + "CrossJoin|"
            strTemp = strTemp + "(|"
            ' Positions 0 and 1 form the innermost CrossJoin, so this hierarchy's set can sit at
            ' any position of the list.
            If MyCPHeirarchies.Item(0).Equals(Me.UniqueName) Then
                strTemp = strTemp + Me.Expression + "|"
            Else
                strTemp = strTemp + "{|"
                strTemp = strTemp + MyCPHeirarchies.Item(0) + ".CurrentMember|"
                strTemp = strTemp + "}|"
            End If
            strTemp = strTemp + ",|"
            If MyCPHeirarchies.Item(1).Equals(Me.UniqueName) Then
                strTemp = strTemp + Me.Expression + "|"
            Else
                strTemp = strTemp + "{|"
                strTemp = strTemp + MyCPHeirarchies.Item(1) + ".CurrentMember|"
                strTemp = strTemp + "}|"
            End If
            strTemp = strTemp + ")|"
            ' This is always true inside this branch. One extra CrossJoin opening is emitted for
            ' each name from index 2 on, and the loop below closes each with one ")|". N names
            ' therefore give N-1 CrossJoin calls in all.
            If MyCPHeirarchies.Count - 3 >= 0 Then
                For i = 2 To MyCPHeirarchies.Count - 1
                    GetGenerateCommandWithoutSet = GetGenerateCommandWithoutSet + "CrossJoin|"
                    GetGenerateCommandWithoutSet = GetGenerateCommandWithoutSet + "(|"
                Next
            End If
            ' Take names H0, H1, H2 with H1 matching UniqueName. This prefix is "CrossJoin|(|",
            ' and strTemp is "CrossJoin|(|{|H0.CurrentMember|}|,|<Expression>|)|". The loop then
            ' adds ",|{|H2.CurrentMember|}|)|", giving CrossJoin(CrossJoin({H0.CurrentMember},
            ' set), {H2.CurrentMember}).
            GetGenerateCommandWithoutSet = GetGenerateCommandWithoutSet + strTemp
            ' Every position is compared with UniqueName, and the matching one becomes this
            ' hierarchy's member set.
            For i = 2 To MyCPHeirarchies.Count - 1
                GetGenerateCommandWithoutSet = GetGenerateCommandWithoutSet + ",|"
                If MyCPHeirarchies.Item(i).Equals(Me.UniqueName) Then
                    GetGenerateCommandWithoutSet = GetGenerateCommandWithoutSet + Me.Expression + "|"
                Else
                    GetGenerateCommandWithoutSet = GetGenerateCommandWithoutSet + "{|"
                    GetGenerateCommandWithoutSet = GetGenerateCommandWithoutSet + MyCPHeirarchies.Item(i) + ".CurrentMember|"
                    GetGenerateCommandWithoutSet = GetGenerateCommandWithoutSet + "}|"
                End If
                GetGenerateCommandWithoutSet = GetGenerateCommandWithoutSet + ")|"
            Next
        End If

        'If this heirarchy has a function ,generate it now.
        If Not MyCPHeirarchy Is Nothing Then
            ' Applied to the whole nested expression, not just this hierarchy's set. When no
            ' function applies or GetFunctionMdx returns empty, the nested text is returned
            ' unchanged.
            If MyCPHeirarchy.CPInnerFunctions.Count > 0 Then
                If GetGenerateCommandWithoutSet = "" Then
                    'nothin to do
                Else
                    strTemp = ""
                    strTemp = MyCPHeirarchy.GetFunctionMdx(GetGenerateCommandWithoutSet)
                    If strTemp <> "" Then
                        GetGenerateCommandWithoutSet = strTemp
                        Exit Function
                    Else
                        'nothing to do
                    End If
                End If
            Else
                'nothing to do
            End If
        End If

    End Function
    ''' <summary>
    ''' Same shape as the two-argument GetGenerateCommandWithoutSet overload, except that the second
    ''' CrossJoin argument is "[SetName]|". The query must therefore also carry the SET that
    ''' WithSetExpression declares.
    ''' </summary>
    Friend Function GetGenerateCommand(ByVal MyUniqueName As String, ByVal MyCPHeirarchy2 As CPHeirarchy) As String
        Dim strDummy As String
        GetGenerateCommand = ""
        If Me.ParserMembers Is Nothing Then
            Exit Function
        End If
        If Me.ParserMembers.Count <= 0 Then
            Exit Function
        End If

        GetGenerateCommand = GetGenerateCommand + "CrossJoin|"
        GetGenerateCommand = GetGenerateCommand + "(|"
        GetGenerateCommand = GetGenerateCommand + "{|"
        GetGenerateCommand = GetGenerateCommand + MyUniqueName + ".CurrentMember|"
        GetGenerateCommand = GetGenerateCommand + "}|"
        GetGenerateCommand = GetGenerateCommand + ",|"
        GetGenerateCommand = GetGenerateCommand + "[" + SetName + "]|"
        GetGenerateCommand = GetGenerateCommand + ")|"

        If Not MyCPHeirarchy2 Is Nothing Then
            If MyCPHeirarchy2.CPInnerFunctions.Count > 0 Then
                If GetGenerateCommand = "" Then
                    'nothin to do
                Else
                    strDummy = ""
                    strDummy = MyCPHeirarchy2.GetFunctionMdx(GetGenerateCommand)
                    If strDummy <> "" Then
                        GetGenerateCommand = strDummy
                        Exit Function
                    Else
                        'nothing to do
                    End If
                End If
            Else
                'nothing to do
            End If
        End If

    End Function
    ''' <summary>
    ''' Produces exactly the same text as GetGenerateCommand(CPHeirarchy): the bracketed set name,
    ''' optionally passed through the inner functions.
    ''' </summary>
    Friend Function GetNonEmptyCrossJoinGenerateCommand(ByVal MyCPHeirarchy As CPHeirarchy) As String
        Dim strDummy As String
        GetNonEmptyCrossJoinGenerateCommand = ""
        If Me.ParserMembers Is Nothing Then
            Exit Function
        End If
        If Me.ParserMembers.Count <= 0 Then
            Exit Function
        End If
        GetNonEmptyCrossJoinGenerateCommand = GetNonEmptyCrossJoinGenerateCommand + "[" + SetName + "]|"
        If Not MyCPHeirarchy Is Nothing Then
            If MyCPHeirarchy.CPInnerFunctions.Count > 0 Then
                If GetNonEmptyCrossJoinGenerateCommand = "" Then
                    'nothin to do
                Else
                    strDummy = ""
                    strDummy = MyCPHeirarchy.GetFunctionMdx(GetNonEmptyCrossJoinGenerateCommand)
                    If strDummy <> "" Then
                        GetNonEmptyCrossJoinGenerateCommand = strDummy
                        Exit Function
                    Else
                        'nothing to do
                    End If
                End If
            Else
                'nothing to do
            End If
        End If

    End Function
    ''' <summary>
    ''' Produces the same text as GetGenerateCommandWithoutSet(CPHeirarchy): the inline braced
    ''' member set, optionally passed through the inner functions.
    ''' </summary>
    Friend Function GetNonEmptyCrossJoinGenerateCommandWithoutSet(ByVal MyCPHeirarchy As CPHeirarchy) As String
        Dim strDummy As String
        GetNonEmptyCrossJoinGenerateCommandWithoutSet = ""
        If Me.ParserMembers Is Nothing Then
            Exit Function
        End If
        If Me.ParserMembers.Count <= 0 Then
            Exit Function
        End If
        GetNonEmptyCrossJoinGenerateCommandWithoutSet = GetNonEmptyCrossJoinGenerateCommandWithoutSet + Me.Expression
        If Not MyCPHeirarchy Is Nothing Then
            If MyCPHeirarchy.CPInnerFunctions.Count > 0 Then
                If GetNonEmptyCrossJoinGenerateCommandWithoutSet = "" Then
                    'nothin to do
                Else
                    strDummy = ""
                    strDummy = MyCPHeirarchy.GetFunctionMdx(GetNonEmptyCrossJoinGenerateCommandWithoutSet)
                    If strDummy <> "" Then
                        GetNonEmptyCrossJoinGenerateCommandWithoutSet = strDummy
                        Exit Function
                    Else
                        'nothing to do
                    End If
                End If
            Else
                'nothing to do
            End If
        End If
    End Function
    ''' <summary>
    ''' Pairs the named hierarchy's current member with this hierarchy's inline set inside
    ''' NonEmptyCrossjoin. For example, "[H]" with members A, B gives
    ''' "NonEmptyCrossjoin|(|{|[H].CurrentMember|}|,|{|A ,|B||}|,2|)|".
    ''' </summary>
    Friend Function GetNonEmptyCrossJoinGenerateCommandWithoutSet(ByVal MyUniqueName As String, ByVal MyCPHeirarchy2 As CPHeirarchy) As String
        Dim strDummy As String
        GetNonEmptyCrossJoinGenerateCommandWithoutSet = ""
        If Me.ParserMembers Is Nothing Then
            Exit Function
        End If
        If Me.ParserMembers.Count <= 0 Then
            Exit Function
        End If
        GetNonEmptyCrossJoinGenerateCommandWithoutSet = GetNonEmptyCrossJoinGenerateCommandWithoutSet + "NonEmptyCrossjoin|"
        GetNonEmptyCrossJoinGenerateCommandWithoutSet = GetNonEmptyCrossJoinGenerateCommandWithoutSet + "(|"
        GetNonEmptyCrossJoinGenerateCommandWithoutSet = GetNonEmptyCrossJoinGenerateCommandWithoutSet + "{|"
        GetNonEmptyCrossJoinGenerateCommandWithoutSet = GetNonEmptyCrossJoinGenerateCommandWithoutSet + MyUniqueName + ".CurrentMember|"
        GetNonEmptyCrossJoinGenerateCommandWithoutSet = GetNonEmptyCrossJoinGenerateCommandWithoutSet + "}|"
        GetNonEmptyCrossJoinGenerateCommandWithoutSet = GetNonEmptyCrossJoinGenerateCommandWithoutSet + ",|"
        GetNonEmptyCrossJoinGenerateCommandWithoutSet = GetNonEmptyCrossJoinGenerateCommandWithoutSet + Me.Expression + "|"
        ' The trailing count equals the number of sets listed, two here. NonEmptyCrossjoin reads
        ' it as how many of the leading sets to return.
        GetNonEmptyCrossJoinGenerateCommandWithoutSet = GetNonEmptyCrossJoinGenerateCommandWithoutSet + ",2|"
        GetNonEmptyCrossJoinGenerateCommandWithoutSet = GetNonEmptyCrossJoinGenerateCommandWithoutSet + ")|"

        If Not MyCPHeirarchy2 Is Nothing Then
            If MyCPHeirarchy2.CPInnerFunctions.Count > 0 Then
                If GetNonEmptyCrossJoinGenerateCommandWithoutSet = "" Then
                    'nothin to do
                Else
                    strDummy = ""
                    strDummy = MyCPHeirarchy2.GetFunctionMdx(GetNonEmptyCrossJoinGenerateCommandWithoutSet)
                    If strDummy <> "" Then
                        GetNonEmptyCrossJoinGenerateCommandWithoutSet = strDummy
                        Exit Function
                    Else
                        'nothing to do
                    End If
                End If
            Else
                'nothing to do
            End If
        End If

    End Function
    ''' <summary>
    ''' Lists all hierarchies as arguments of one flat NonEmptyCrossjoin call instead of nesting
    ''' them, and ends with the list's count. Only lists of three or more names produce text. One or
    ''' two names leave the result empty and skip the function step.
    ''' </summary>
    Friend Function GetNonEmptyCrossJoinGenerateCommandWithoutSet(ByVal MyCPHeirarchies As CPStrings, ByVal MyCPHeirarchy As CPHeirarchy) As String
        Dim i As Integer
        Dim strTemp2, strTemp As String
        GetNonEmptyCrossJoinGenerateCommandWithoutSet = ""
        If Me.ParserMembers Is Nothing Then
            Exit Function
        End If
        If Me.ParserMembers.Count <= 0 Then
            Exit Function
        End If
        If MyCPHeirarchies Is Nothing Then
            Exit Function
        End If
        If MyCPHeirarchies.Count <= 0 Then
            Exit Function
        End If
        If MyCPHeirarchies.Count > 2 Then
            strTemp = ""
            GetNonEmptyCrossJoinGenerateCommandWithoutSet = GetNonEmptyCrossJoinGenerateCommandWithoutSet + "NonEmptyCrossjoin|"
            GetNonEmptyCrossJoinGenerateCommandWithoutSet = GetNonEmptyCrossJoinGenerateCommandWithoutSet + "(|"
            ' As in the CrossJoin overloads, every position here is compared with UniqueName,
            ' including 0 and 1. The sets are listed flat, in the order of MyCPHeirarchies.
            For i = 0 To MyCPHeirarchies.Count - 1
                If strTemp <> "" Then
                    strTemp += ",|"
                End If
                If MyCPHeirarchies.Item(i).Equals(Me.UniqueName) Then
                    strTemp = strTemp + Me.Expression + "|"
                Else
                    strTemp = strTemp + "{|"
                    strTemp = strTemp + MyCPHeirarchies.Item(i) + ".CurrentMember|"
                    strTemp = strTemp + "}|"
                End If
            Next
            GetNonEmptyCrossJoinGenerateCommandWithoutSet = GetNonEmptyCrossJoinGenerateCommandWithoutSet + strTemp
            ' Take names H0, H1, H2 with H1 matching UniqueName. The result is
            ' "NonEmptyCrossjoin|(|{|H0.CurrentMember|}|,|<Expression>|,|{|H2.CurrentMember|}|,3|)|",
            ' so every listed set is returned.
            GetNonEmptyCrossJoinGenerateCommandWithoutSet = GetNonEmptyCrossJoinGenerateCommandWithoutSet + "," + MyCPHeirarchies.Count.ToString + "|"
            GetNonEmptyCrossJoinGenerateCommandWithoutSet = GetNonEmptyCrossJoinGenerateCommandWithoutSet + ")|"
        End If

        'now generate the heirarchy's function if exists
        If Not MyCPHeirarchy Is Nothing Then
            If MyCPHeirarchy.CPInnerFunctions.Count > 0 Then
                If GetNonEmptyCrossJoinGenerateCommandWithoutSet = "" Then
                    'nothin to do
                Else
                    strTemp2 = ""
                    strTemp2 = MyCPHeirarchy.GetFunctionMdx(GetNonEmptyCrossJoinGenerateCommandWithoutSet)
                    If strTemp2 <> "" Then
                        GetNonEmptyCrossJoinGenerateCommandWithoutSet = strTemp2
                        Exit Function
                    Else
                        'nothing to do
                    End If
                End If
            Else
                'nothing to do
            End If
        End If


    End Function
    ''' <summary>
    ''' Named-set counterpart of the two-argument NonEmptyCrossJoinGenerateCommandWithoutSet
    ''' overload. The second argument is "[SetName]|" and the count is fixed at 2.
    ''' </summary>
    Friend Function GetNonEmptyCrossJoinGenerateCommand(ByVal MyUniqueName As String, ByVal MyCPHeirarchy2 As CPHeirarchy) As String
        Dim strDummy As String
        GetNonEmptyCrossJoinGenerateCommand = ""
        If Me.ParserMembers Is Nothing Then
            Exit Function
        End If
        If Me.ParserMembers.Count <= 0 Then
            Exit Function
        End If

        GetNonEmptyCrossJoinGenerateCommand = GetNonEmptyCrossJoinGenerateCommand + "NonEmptyCrossjoin|"
        GetNonEmptyCrossJoinGenerateCommand = GetNonEmptyCrossJoinGenerateCommand + "(|"
        GetNonEmptyCrossJoinGenerateCommand = GetNonEmptyCrossJoinGenerateCommand + "{|"
        GetNonEmptyCrossJoinGenerateCommand = GetNonEmptyCrossJoinGenerateCommand + MyUniqueName + ".CurrentMember|"
        GetNonEmptyCrossJoinGenerateCommand = GetNonEmptyCrossJoinGenerateCommand + "}|"
        GetNonEmptyCrossJoinGenerateCommand = GetNonEmptyCrossJoinGenerateCommand + ",|"
        GetNonEmptyCrossJoinGenerateCommand = GetNonEmptyCrossJoinGenerateCommand + "[" + SetName + "]|"
        GetNonEmptyCrossJoinGenerateCommand = GetNonEmptyCrossJoinGenerateCommand + ",2|"
        GetNonEmptyCrossJoinGenerateCommand = GetNonEmptyCrossJoinGenerateCommand + ")|"

        If Not MyCPHeirarchy2 Is Nothing Then
            If MyCPHeirarchy2.CPInnerFunctions.Count > 0 Then
                If GetNonEmptyCrossJoinGenerateCommand = "" Then
                    'nothin to do
                Else
                    strDummy = ""
                    strDummy = MyCPHeirarchy2.GetFunctionMdx(GetNonEmptyCrossJoinGenerateCommand)
                    If strDummy <> "" Then
                        GetNonEmptyCrossJoinGenerateCommand = strDummy
                        Exit Function
                    Else
                        'nothing to do
                    End If
                End If
            Else
                'nothing to do
            End If
        End If

    End Function

    ''' <summary>
    ''' Named-set counterpart of the list overload of GetGenerateCommandWithoutSet. It uses the same
    ''' nesting and counts, with "[SetName]|" at the position that matches UniqueName.
    ''' </summary>
    Friend Function GetGenerateCommand(ByVal MyCPHeirarchies As CPStrings, ByVal MyCPHeirarchy As CPHeirarchy) As String
        Dim iCPHeirarchies As Integer
        Dim strTemp As String
        Dim i As Integer

        GetGenerateCommand = ""
        If Me.ParserMembers Is Nothing Then
            Exit Function
        End If
        If Me.ParserMembers.Count <= 0 Then
            Exit Function
        End If
        If MyCPHeirarchies Is Nothing Then
            Exit Function
        End If
        If MyCPHeirarchies.Count <= 0 Then
            Exit Function
        End If
        iCPHeirarchies = MyCPHeirarchies.Count
        If iCPHeirarchies = 1 Then
            'nothing  to do . this case never happens
        ElseIf iCPHeirarchies = 2 Then
        ElseIf iCPHeirarchies > 2 Then
            strTemp = ""
            strTemp = strTemp + "CrossJoin|"
            strTemp = strTemp + "(|"
            If MyCPHeirarchies.Item(0).Equals(Me.UniqueName) Then
                strTemp = strTemp + "[" + SetName + "]|"
            Else
                strTemp = strTemp + "{|"
                strTemp = strTemp + MyCPHeirarchies.Item(0) + ".CurrentMember|"
                strTemp = strTemp + "}|"
            End If
            strTemp = strTemp + ",|"
            If MyCPHeirarchies.Item(1).Equals(Me.UniqueName) Then
                strTemp = strTemp + "[" + SetName + "]|"
            Else
                strTemp = strTemp + "{|"
                strTemp = strTemp + MyCPHeirarchies.Item(1) + ".CurrentMember|"
                strTemp = strTemp + "}|"
            End If
            strTemp = strTemp + ")|"
            ' As in the set-free overload, this check always holds in the >2 branch. N names give
            ' N-2 outer openings, and the loop below closes each one.
            If MyCPHeirarchies.Count - 3 >= 0 Then
                For i = 2 To MyCPHeirarchies.Count - 1
                    GetGenerateCommand = GetGenerateCommand + "CrossJoin|"
                    GetGenerateCommand = GetGenerateCommand + "(|"
                Next
            End If
            GetGenerateCommand = GetGenerateCommand + strTemp
            ' As in the set-free overload, every position is compared with UniqueName, and a
            ' match becomes [SetName].
            For i = 2 To MyCPHeirarchies.Count - 1
                GetGenerateCommand = GetGenerateCommand + ",|"
                If MyCPHeirarchies.Item(i).Equals(Me.UniqueName) Then
                    GetGenerateCommand = GetGenerateCommand + "[" + SetName + "]|"
                Else
                    GetGenerateCommand = GetGenerateCommand + "{|"
                    GetGenerateCommand = GetGenerateCommand + MyCPHeirarchies.Item(i) + ".CurrentMember|"
                    GetGenerateCommand = GetGenerateCommand + "}|"
                End If
                GetGenerateCommand = GetGenerateCommand + ")|"
            Next
        End If

        'If this heirarchy has a function ,generate it now.
        If Not MyCPHeirarchy Is Nothing Then
            If MyCPHeirarchy.CPInnerFunctions.Count > 0 Then
                If GetGenerateCommand = "" Then
                    'nothin to do
                Else
                    strTemp = ""
                    strTemp = MyCPHeirarchy.GetFunctionMdx(GetGenerateCommand)
                    If strTemp <> "" Then
                        GetGenerateCommand = strTemp
                        Exit Function
                    Else
                        'nothing to do
                    End If
                End If
            Else
                'nothing to do
            End If
        End If


    End Function
    ''' <summary>
    ''' Named-set counterpart of the flat list overload. Three or more names give NonEmptyCrossjoin
    ''' over every listed set, with "[SetName]|" at the matching position, and the final argument is
    ''' the list's count.
    ''' </summary>
    Friend Function GetNonEmptyCrossJoinGenerateCommand(ByVal MyCPHeirarchies As CPStrings, ByVal MyCPHeirarchy As CPHeirarchy) As String
        Dim i As Integer
        Dim strTemp2, strTemp As String
        GetNonEmptyCrossJoinGenerateCommand = ""
        If Me.ParserMembers Is Nothing Then
            Exit Function
        End If
        If Me.ParserMembers.Count <= 0 Then
            Exit Function
        End If
        If MyCPHeirarchies Is Nothing Then
            Exit Function
        End If
        If MyCPHeirarchies.Count <= 0 Then
            Exit Function
        End If
        If MyCPHeirarchies.Count > 2 Then
            strTemp = ""
            GetNonEmptyCrossJoinGenerateCommand = GetNonEmptyCrossJoinGenerateCommand + "NonEmptyCrossjoin|"
            GetNonEmptyCrossJoinGenerateCommand = GetNonEmptyCrossJoinGenerateCommand + "(|"
            For i = 0 To MyCPHeirarchies.Count - 1
                If strTemp <> "" Then
                    strTemp += ",|"
                End If
                If MyCPHeirarchies.Item(i).Equals(Me.UniqueName) Then
                    strTemp = strTemp + "[" + SetName + "]|"
                Else
                    strTemp = strTemp + "{|"
                    strTemp = strTemp + MyCPHeirarchies.Item(i) + ".CurrentMember|"
                    strTemp = strTemp + "}|"
                End If
            Next
            GetNonEmptyCrossJoinGenerateCommand = GetNonEmptyCrossJoinGenerateCommand + strTemp
            ' The count is written straight after the last set's "|" marker, for example ",3|" for
            ' three names.
            GetNonEmptyCrossJoinGenerateCommand = GetNonEmptyCrossJoinGenerateCommand + "," + MyCPHeirarchies.Count.ToString + "|"
            GetNonEmptyCrossJoinGenerateCommand = GetNonEmptyCrossJoinGenerateCommand + ")|"
        End If

        'now generate the heirarchy's function if exists
        If Not MyCPHeirarchy Is Nothing Then
            If MyCPHeirarchy.CPInnerFunctions.Count > 0 Then
                If GetNonEmptyCrossJoinGenerateCommand = "" Then
                    'nothin to do
                Else
                    strTemp2 = ""
                    strTemp2 = MyCPHeirarchy.GetFunctionMdx(GetNonEmptyCrossJoinGenerateCommand)
                    If strTemp2 <> "" Then
                        GetNonEmptyCrossJoinGenerateCommand = strTemp2
                        Exit Function
                    Else
                        'nothing to do
                    End If
                End If
            Else
                'nothing to do
            End If
        End If
    End Function

    ''' <summary>
    ''' Renders one inner function around MyInnerMdx, and the inner text is always braced. Functions
    ''' other than Item are opened as "Name|(|{|inner|}|". Arguments from the first parameter (and,
    ''' for Order, the second) are then appended by function name, and the call is closed with
    ''' "|)|". A parameter collection that is Nothing or empty adds no arguments.
    ''' </summary>
    Private Function GetFunctionMdx(ByRef MyCPInnerFunction As CPInnerFunction, ByVal MyInnerMdx As String) As String
        GetFunctionMdx = ""
        If MyCPInnerFunction.FunctionName = "Item" Then
            GetFunctionMdx = GetFunctionMdx + "{|" + MyInnerMdx + "|}|"
        Else
            GetFunctionMdx = GetFunctionMdx + MyCPInnerFunction.FunctionName + "|(|"
            GetFunctionMdx = GetFunctionMdx + "{|" + MyInnerMdx + "|}|"
        End If

        Select Case MyCPInnerFunction.FunctionName
            ' These take a count and a tuple. The count is ParameterValueExpression when
            ' non-empty, otherwise the numeric value through CStr. With numeric 10 and tuple T,
            ' TopCount gives "TopCount|(|{|inner|}|,10, T|)|".
            Case "TopCount", "TopPercent", "TopSum", "BottomCount", "BottomPercent", "BottomSum"
                If Not MyCPInnerFunction.FunctionParameters Is Nothing Then
                    If MyCPInnerFunction.FunctionParameters.Count > 0 Then
                        GetFunctionMdx = GetFunctionMdx + ","
                        If MyCPInnerFunction.FunctionParameters.Item(0).ParameterValueExpression = "" Then
                            GetFunctionMdx = GetFunctionMdx + CStr(MyCPInnerFunction.FunctionParameters.Item(0).ParameterValueNumeric)
                        Else
                            GetFunctionMdx = GetFunctionMdx + MyCPInnerFunction.FunctionParameters.Item(0).ParameterValueExpression
                        End If
                        GetFunctionMdx = GetFunctionMdx + ", "
                        GetFunctionMdx = GetFunctionMdx + MyCPInnerFunction.FunctionParameters.Item(0).ParameterTupleExpression
                    End If
                End If

            ' NonEmpty takes only ParameterTupleExpression_NonEmpty, not the plain tuple used by
            ' the Top and Bottom functions.
            Case "NonEmpty"

                If Not MyCPInnerFunction.FunctionParameters Is Nothing Then
                    If MyCPInnerFunction.FunctionParameters.Count > 0 Then
                        GetFunctionMdx = GetFunctionMdx + ","
                        GetFunctionMdx = GetFunctionMdx + MyCPInnerFunction.FunctionParameters.Item(0).ParameterTupleExpression_NonEmpty
                    End If
                End If

            ' Head and Tail take only the count, chosen the same way as for TopCount, with no
            ' tuple.
            Case "Head", "Tail"

                If Not MyCPInnerFunction.FunctionParameters Is Nothing Then
                    If MyCPInnerFunction.FunctionParameters.Count > 0 Then
                        GetFunctionMdx = GetFunctionMdx + ","
                        If MyCPInnerFunction.FunctionParameters.Item(0).ParameterValueExpression = "" Then
                            GetFunctionMdx = GetFunctionMdx + CStr(MyCPInnerFunction.FunctionParameters.Item(0).ParameterValueNumeric)
                        Else
                            GetFunctionMdx = GetFunctionMdx + MyCPInnerFunction.FunctionParameters.Item(0).ParameterValueExpression
                        End If
                    End If
                End If
            ' Item is not opened as a call. With a parameter it returns early as
            ' "{|inner|}|).Item(n)|". Without one it falls through to the closing "|)|".
            Case "Item"

                If Not MyCPInnerFunction.FunctionParameters Is Nothing Then
                    If MyCPInnerFunction.FunctionParameters.Count > 0 Then
                        GetFunctionMdx = GetFunctionMdx + ").Item("
                        If MyCPInnerFunction.FunctionParameters.Item(0).ParameterValueExpression = "" Then
                            GetFunctionMdx = GetFunctionMdx + CStr(MyCPInnerFunction.FunctionParameters.Item(0).ParameterValueNumeric)
                        Else
                            GetFunctionMdx = GetFunctionMdx + MyCPInnerFunction.FunctionParameters.Item(0).ParameterValueExpression
                        End If
                        GetFunctionMdx = GetFunctionMdx + ")|"
                        Exit Function
                    End If
                End If
            Case "Order"
                If Not MyCPInnerFunction.FunctionParameters Is Nothing Then
                    If MyCPInnerFunction.FunctionParameters.Count > 0 Then
                        GetFunctionMdx = GetFunctionMdx + ", "
                        GetFunctionMdx = GetFunctionMdx + MyCPInnerFunction.FunctionParameters.Item(0).ParameterTupleExpression
                        ' Order adds the tuple and then a sort direction. One parameter gives
                        ' BDESC, and two parameters give the second one's value expression. Three
                        ' or more parameters add no direction.
                        Select Case MyCPInnerFunction.FunctionParameters.Count - 1
                            Case 0
                                GetFunctionMdx = GetFunctionMdx + ", BDESC"
                            Case 1
                                GetFunctionMdx += " ," + MyCPInnerFunction.FunctionParameters.Item(1).ParameterValueExpression
                        End Select
                    End If
                End If
            ' Filter with any operator other than the three negated ones builds "tuple op value",
            ' using the same value choice as TopCount. Tuple T, OperatorMore and numeric 5 give
            ' "Filter|(|{|inner|}|, T > 5|)|".
            Case "Filter"
                If Not MyCPInnerFunction.FunctionParameters Is Nothing Then
                    If MyCPInnerFunction.FunctionParameters.Count > 0 Then
                        GetFunctionMdx = GetFunctionMdx + ", "
                        ' For OperatorNot, OperatorNotIsEmpty and OperatorNotNull,
                        ' ParameterMembersExpression is the whole condition, and the call is
                        ' closed here with no operator or value.
                        If MyCPInnerFunction.FunctionParameters.Item(0).ParameterOperator = Server.CPInnerFunction.CPInnerFunctionOperator.OperatorNot Or _
                            MyCPInnerFunction.FunctionParameters.Item(0).ParameterOperator = _
                            Server.CPInnerFunction.CPInnerFunctionOperator.OperatorNotIsEmpty Or _
                            MyCPInnerFunction.FunctionParameters.Item(0).ParameterOperator = _
                            Server.CPInnerFunction.CPInnerFunctionOperator.OperatorNotNull Then
                            GetFunctionMdx = GetFunctionMdx + MyCPInnerFunction.FunctionParameters.Item(0).ParameterMembersExpression
                            GetFunctionMdx = GetFunctionMdx + "|)|"
                            Exit Function
                        Else
                            GetFunctionMdx = GetFunctionMdx + MyCPInnerFunction.FunctionParameters.Item(0).ParameterTupleExpression
                            Select Case MyCPInnerFunction.FunctionParameters.Item(0).ParameterOperator
                                Case Server.CPInnerFunction.CPInnerFunctionOperator.OperatorDifferent
                                    GetFunctionMdx = GetFunctionMdx + " <> "
                                Case Server.CPInnerFunction.CPInnerFunctionOperator.OperatorEqual
                                    GetFunctionMdx = GetFunctionMdx + " = "
                                Case Server.CPInnerFunction.CPInnerFunctionOperator.OperatorLess
                                    GetFunctionMdx = GetFunctionMdx + " < "
                                Case Server.CPInnerFunction.CPInnerFunctionOperator.OperatorLessOrEqual
                                    GetFunctionMdx = GetFunctionMdx + " <= "
                                Case Server.CPInnerFunction.CPInnerFunctionOperator.OperatorMore
                                    GetFunctionMdx = GetFunctionMdx + " > "
                                Case Server.CPInnerFunction.CPInnerFunctionOperator.OperatorMoreOrEqual
                                    GetFunctionMdx = GetFunctionMdx + " >= "
                                ' OperatorNone writes the literal word none between tuple and
                                ' value. An operator not listed here writes nothing, so tuple and
                                ' value run together.
                                Case Server.CPInnerFunction.CPInnerFunctionOperator.OperatorNone
                                    GetFunctionMdx = GetFunctionMdx + " none "
                            End Select
                            If MyCPInnerFunction.FunctionParameters.Item(0).ParameterValueExpression = "" Then
                                GetFunctionMdx = GetFunctionMdx + CStr(MyCPInnerFunction.FunctionParameters.Item(0).ParameterValueNumeric)
                            Else
                                GetFunctionMdx = GetFunctionMdx + MyCPInnerFunction.FunctionParameters.Item(0).ParameterValueExpression
                            End If
                        End If
                    End If
                End If
        End Select
        ' Closes the call opened above. A function with no case of its own, or with missing
        ' parameters, gets only the braced set, as in "Name|(|{|inner|}||)|".
        GetFunctionMdx = GetFunctionMdx + "|)|"
    End Function
    ''' <summary>
    ''' Declares the member set under SetName. Set name S with members A, B gives "SET|[S]|AS|'|{|A
    ''' ,|B||}|'||". It returns empty when there are no members, so no declaration is emitted.
    ''' </summary>
    Public ReadOnly Property WithSetExpression() As String
        Get
            Dim strTempGetHeirarchyCommand As String
            Dim strTempSetHeirarchy As String
            strTempSetHeirarchy = ""
            ' Called without a CPHeirarchy, so inner functions never wrap the declared set. They
            ' are applied only by the builders that receive one.
            strTempGetHeirarchyCommand = Me.GetHeirarchyCommand
            If strTempGetHeirarchyCommand = "" Then
                WithSetExpression = strTempSetHeirarchy
                Exit Property
            End If

            strTempSetHeirarchy += "SET|"
            strTempSetHeirarchy = strTempSetHeirarchy + "[" + SetName + "]|"
            strTempSetHeirarchy += "AS|"
            strTempSetHeirarchy += "'|"
            strTempSetHeirarchy = strTempSetHeirarchy + strTempGetHeirarchyCommand + "|"
            strTempSetHeirarchy += "'|"
            strTempSetHeirarchy += "|"

            WithSetExpression = strTempSetHeirarchy

        End Get
    End Property
    ''' <summary>
    ''' Recomputed on every read from the current members, braced and without inner functions. The
    ''' WithoutSet builders inline this text.
    ''' </summary>
    Public ReadOnly Property Expression() As String
        Get
            Expression = Me.GetHeirarchyCommand
        End Get
    End Property
    ''' <summary>
    ''' Generated on first read and cached in mvarSetName. Brackets are removed, dots become
    ''' underscores and GetGUID's text is appended. UniqueName "[Time].[Year]" becomes "Time_Year"
    ''' followed by that text.
    ''' </summary>
    Public ReadOnly Property SetName() As String
        Get
            If mvarSetName Is Nothing Then
                mvarSetName = ""
            End If
            ' Because the result is cached, every later read returns the same name. The
            ' declaration and the references built at different times therefore match.
            If mvarSetName = "" Then
                mvarSetName = UniqueName
                mvarSetName = Replace(mvarSetName, "[", "")
                mvarSetName = Replace(mvarSetName, "]", "")
                mvarSetName = Replace(mvarSetName, ".", "_")
                mvarSetName = mvarSetName + GetGUID(False, True)
            End If
            SetName = mvarSetName
        End Get
    End Property

    Public Property SubTotalSetName() As String
        Get
            Return mvarSubTotalSetName
        End Get
        Set(ByVal value As String)
            mvarSubTotalSetName = value
        End Set
    End Property
End Class
