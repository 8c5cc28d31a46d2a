' Builds MDX text fragments for the parser designer: an axis member list per hierarchy, a subtotal
' variant that pairs each measure with a "% in G" calculated measure, a pivot-table variant that
' registers pivot elements per hierarchy before generating its MDX, and the WHERE slicer. Every
' fragment uses "|" as a line-break marker, which OptimizeMdxCommand turns into CRLF while tidying
' whitespace; of these builders only WhereClause runs it on its own result. WhereClause sets
' mvarParserObjects, then calls ExtractHeirarchies and ExtractMembers before reading
' mvarParserHeirarchies. It also refills mvarParserFilterMembers and caches its output in
' mvarWhereClause.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Partial Public Class ParserDesigner

#Region "Variables"

#End Region

#Region "Methods"

    ''' <summary>
    ''' Turns "|"-marked MDX into multi-line text: each "|" becomes CRLF, tabs become three spaces,
    ''' blank lines collapse and leading spaces on each line are removed. An empty input comes back
    ''' unchanged.
    ''' </summary>
    Private Function OptimizeMdxCommand(ByVal InputString As String) As String
        Dim I As Integer
        Dim ReturnValue As String = String.Empty
        Try
            ReturnValue = InputString
            If ReturnValue.Length > 0 Then
                ' "|" is the line marker that every builder in this class appends after each MDX
                ' token.
                ReturnValue = Replace(ReturnValue, "|", vbCrLf)
                ReturnValue = Replace(ReturnValue, vbTab, "   ")
                ReturnValue = ReturnValue.Trim()
                ' Replace matches without overlap, so three CRLFs in a row become two on one pass;
                ' the loop repeats until no double CRLF is left.
                Do While True
                    I = InStr(1, ReturnValue, vbCrLf & vbCrLf, CompareMethod.Text)
                    If I > 0 Then
                        ReturnValue = Replace(ReturnValue, vbCrLf & vbCrLf, vbCrLf)
                        ReturnValue = ReturnValue.Trim()
                    Else
                        Exit Do
                    End If
                Loop
                ' Each pass removes one space after every line break, so "CRLF + three spaces +
                ' [A]" needs three passes to become "CRLF[A]". Spaces at the end of a line are
                ' kept.
                Do While True
                    I = InStr(1, ReturnValue, vbCrLf & " ", CompareMethod.Text)
                    If I > 0 Then
                        ReturnValue = Replace(ReturnValue, vbCrLf & " ", vbCrLf)
                        ReturnValue = ReturnValue.Trim()
                    Else
                        Exit Do
                    End If
                Loop
                If Left(ReturnValue, vbCrLf.Length) = vbCrLf Then ReturnValue = Mid(ReturnValue, vbCrLf.Length + 1)
                If Right(ReturnValue, vbCrLf.Length) = vbCrLf Then ReturnValue = Mid(ReturnValue, 1, ReturnValue.Length - vbCrLf.Length)
            End If
            Return ReturnValue
        Catch ex As Exception
        Finally
            ' Because the Finally assigns the function result, an exception returns whatever
            ' ReturnValue held when it was thrown.
            OptimizeMdxCommand = ReturnValue
        End Try

    End Function

    ''' <summary>
    ''' Joins the MDX of the included members only. For members a and b the result is "a ,|b|". An
    ''' empty string comes back when the list is Nothing, empty or has no included member.
    ''' </summary>
    Private Function GetHeirarchyCommand(ByVal MyHeirarchy As ParserHeirarchy) As String
        Dim ReturnValue As String = ""
        If MyHeirarchy.ParserMembers Is Nothing Then Return ReturnValue
        If MyHeirarchy.ParserMembers.Count <= 0 Then Return ReturnValue
        For Each Ch As ParserMember In MyHeirarchy.ParserMembers
            If Not Ch.IsIncluded Then Continue For
            If Not ReturnValue = "" Then ReturnValue &= " ,|"
            ReturnValue &= Ch.GetMdxCommand()
        Next
        If Not ReturnValue = "" Then ReturnValue &= "|"
        Return ReturnValue
    End Function

#Region "PivorTable"
    ''' <summary>
    ''' Apart from the Nothing/empty guard, MyHeirarchy is not read. The output comes from every
    ''' hierarchy in mvarParserHeirarchies, each matched to its server object in mvarParserObjects.
    ''' </summary>
    Private Function GetHeirarchyCommand_Pivot(ByVal MyHeirarchy As ParserHeirarchy) As String
        Dim ReturnValue As String = ""
        If MyHeirarchy.ParserMembers Is Nothing Then Return ReturnValue
        If MyHeirarchy.ParserMembers.Count <= 0 Then Return ReturnValue
        Dim itsOK As Boolean = False
        For Each ph As ParserHeirarchy In mvarParserHeirarchies
            If ph.IsMeasure Then
                For Each Pobj As ParserObject In mvarParserObjects
                    ' GetType Is GetType(Measure) matches the exact type only, so objects of a
                    ' subclass of Measure are skipped. Only the first matching measure is used
                    ' before Exit For.
                    If Pobj.ServerObject.GetType Is GetType(Measure) Then
                        Dim xMeas As Measure = DirectCast(Pobj.ServerObject, Measure)
                        Dim xHier As Heirarchy = xMeas.Heirarchy
                        itsOK = True
                        ' Header is the measures' hierarchy name in upper case. Each measure then
                        ' adds its entry with a trailing "||M€M||". For measures [M].[S] and
                        ' [M].[C] this gives
                        ' "[M]||MS€MS||[M].[S]||status€||active||M€M||[M].[C]||status€||active||M€M||"
                        ' before the trim below.
                        Dim PivotString As String = DirectCast(xHier, BaseObject).UniqueName.ToUpper & "||MS€MS||"
                        For Each Pobj2 As ParserObject In mvarParserObjects
                            If Pobj2.ServerObject.GetType Is GetType(Measure) Then
                                PivotString &= Pobj2.UniqueName & "||status€||active||M€M||"
                            End If
                        Next
                        ' "||M€M||" is 7 characters, so this removes the separator after the last
                        ' measure.
                        If PivotString.Length > 7 Then PivotString = PivotString.Substring(0, PivotString.Length - 7)
                        xHier.PivotTableString = PivotString
                        If String.IsNullOrEmpty(xHier.PivotTableString) Then
                            xHier.PivotTableElements = Me.GeneratePivotBaseElement(xHier)
                        Else
                            xHier.PivotTableElements = Me.GeneratePivotFromString(xHier)
                        End If
                        ' Elements go into the columns or rows dictionary by the current axis,
                        ' keyed by the upper-case unique name. The first registration for a key
                        ' wins, and any other axis index stores nothing.
                        If Me.ParserAxisIndex = ParserAxisIndex.AxisIndexColumns Then
                            If Not Me.PivotHcolumns.ContainsKey(DirectCast(xHier, BaseObject).UniqueName.ToUpper()) Then
                                Me.PivotHcolumns.Add(DirectCast(xHier, BaseObject).UniqueName.ToUpper(), xHier.PivotTableElements)
                            End If
                        ElseIf Me.ParserAxisIndex = ParserAxisIndex.AxisIndexRows Then
                            If Not Me.PivotHrows.ContainsKey(DirectCast(xHier, BaseObject).UniqueName.ToUpper()) Then
                                Me.PivotHrows.Add(DirectCast(xHier, BaseObject).UniqueName.ToUpper(), xHier.PivotTableElements)
                            End If
                        End If
                        Exit For
                    End If
                Next
            Else
                ' Non-measure hierarchies are matched to the Heirarchy server object with the same
                ' unique name. Their elements are built from the stored pivot string, or from a
                ' base element when that string is empty.
                For Each Pobj As ParserObject In mvarParserObjects
                    If Pobj.ServerObject.GetType Is GetType(Heirarchy) Then
                        Dim xHier As Heirarchy = DirectCast(Pobj.ServerObject, Heirarchy)
                        If Not DirectCast(xHier, BaseObject).UniqueName = ph.UniqueName Then Continue For

                        If String.IsNullOrEmpty(xHier.PivotTableString) Then
                            xHier.PivotTableElements = Me.GeneratePivotBaseElement(xHier)
                        Else
                            xHier.PivotTableElements = Me.GeneratePivotFromString(xHier)
                        End If
                        If Me.ParserAxisIndex = ParserAxisIndex.AxisIndexColumns Then
                            If Not Me.PivotHcolumns.ContainsKey(DirectCast(xHier, BaseObject).UniqueName.ToUpper()) Then
                                Me.PivotHcolumns.Add(DirectCast(xHier, BaseObject).UniqueName.ToUpper(), xHier.PivotTableElements)
                            End If
                        ElseIf Me.ParserAxisIndex = ParserAxisIndex.AxisIndexRows Then
                            If Not Me.PivotHrows.ContainsKey(DirectCast(xHier, BaseObject).UniqueName.ToUpper()) Then
                                Me.PivotHrows.Add(DirectCast(xHier, BaseObject).UniqueName.ToUpper(), xHier.PivotTableElements)
                            End If
                        End If
                        Exit For
                    End If
                Next
            End If

        Next

        ' The MDX is generated from the state registered above, not from MyHeirarchy. A trailing
        ' "|" is appended only when that MDX is non-empty.
        ReturnValue = Me.GeneatePivotTableMDX(Nothing, ParserAxisIndex.AxisIndexUndefined)
        If Not ReturnValue = "" Then ReturnValue &= "|"
        Return ReturnValue
    End Function
#End Region

    ''' <summary>
    ''' For each included measure member this emits its MDX, then a companion name built as
    ''' measuresHUN &amp; ".[% in G name]". Pairs are separated by " ,|", and the whole ends with
    ''' "|".
    ''' </summary>
    Private Function GetHeirarchyCommandMeasures_SubTotal(ByVal MyHeirarchy As ParserHeirarchy) As String
        Dim ReturnValue As String = ""
        If MyHeirarchy.ParserMembers Is Nothing Then Return ReturnValue
        If MyHeirarchy.ParserMembers.Count <= 0 Then Return ReturnValue
        For Each Ch As ParserMember In MyHeirarchy.ParserMembers
            If Not Ch.IsIncluded Then Continue For
            If Not ReturnValue = "" Then ReturnValue &= " ,|"
            ReturnValue &= Ch.GetMdxCommand()
            ReturnValue &= ",|"
            ' Derives the bare name, using a placeholder token to shield escaped "]]" while single
            ' brackets are removed. If measuresHUN is "[M]", then "[M].[Net]]Sales]" →
            ' ".[Net]]Sales]" → "Net]]Sales", giving "[M].[% in G Net]]Sales]".
            Dim m As String = Replace(Ch.UniqueName, measuresHUN, "")
            m = Replace(m, "]]", "blablajojjoj")
            m = Replace(m, ".[", "")
            m = Replace(m, "]", "")
            m = Replace(m, "blablajojjoj", "]]")
            ReturnValue &= measuresHUN & ".[% in G " & m & "]|"
        Next
        If Not ReturnValue = "" Then ReturnValue &= "|"
        Return ReturnValue
    End Function

    ''' <summary>
    ''' Looks up the CP hierarchy by the parser hierarchy's unique name. Returns Nothing when the
    ''' argument, the collection or its contents are missing.
    ''' </summary>
    Private Function GetCPHierarchy(ByRef MyParserHeirarchy As ParserHeirarchy) As CPHeirarchy
        Dim ReturnCPHierarchy As CPHeirarchy = Nothing
        If MyParserHeirarchy Is Nothing Then Return ReturnCPHierarchy
        If CPHeirarchies Is Nothing Then Return ReturnCPHierarchy
        If CPHeirarchies.Count <= 0 Then Return ReturnCPHierarchy
        ReturnCPHierarchy = CPHeirarchies.Item(MyParserHeirarchy.UniqueName)
        Return ReturnCPHierarchy
    End Function

    ''' <summary>
    ''' Builds the slicer tuple: one entry per hierarchy that has members, wrapped in "WHERE (" ...
    ''' ")" when MyIncludeWhereCluase is True.
    ''' </summary>
    Public Overridable Function WhereClause(ByRef MyParserObjects As ParserObjects, Optional ByVal MyIncludeWhereCluase As Boolean = True) As String
        ' A Nothing or empty argument keeps the objects from the previous call; the extraction
        ' calls below then read mvarParserObjects.
        If Not (MyParserObjects Is Nothing OrElse MyParserObjects.Count <= 0) Then mvarParserObjects = MyParserObjects
        ExtractHeirarchies()
        ExtractMembers()
        ' The server type comes from the argument as passed, even when the stored objects were
        ' kept instead.
        ServerType = CurrentServerType(MyParserObjects)
        Dim OutputString As String = ""
        ' These returns happen before mvarParserFilterMembers is rebuilt and before
        ' mvarWhereClause is set, so both keep their previous values.
        If mvarParserHeirarchies Is Nothing Then Return OutputString
        If mvarParserHeirarchies.Count <= 0 Then Return OutputString
        ' Filter members are rebuilt from scratch on each call that reaches this point.
        mvarParserFilterMembers = New ParserFilterMembers
        Dim TargetString() As String = Nothing
        Dim TotalTargetString() As String = Nothing
        If MyIncludeWhereCluase Then
            OutputString &= "WHERE |"
            OutputString &= "(|"
        End If

        ' Servers not listed here get a named calculated member per multi-member hierarchy. The
        ' listed MSOLAP versions put a member set straight into the slicer.
        If Not (ServerType = OlapServerType.MSOLAPServer_2014 Or ServerType = OlapServerType.MSOLAPServer_2005 Or ServerType = OlapServerType.MSOLAPServer_2012 Or ServerType = OlapServerType.MSOLAPServer_2008) Then
            For Each PH As ParserHeirarchy In mvarParserHeirarchies
                If Not PH.ParserMembers Is Nothing Then
                    If PH.ParserMembers.Count > 0 Then
                        ' Every member is added here, IsIncluded or not; the array grows by one
                        ' slot per member.
                        For Each Ch As ParserMember In PH.ParserMembers
                            If TargetString Is Nothing Then
                                ReDim TargetString(0)
                            Else
                                ReDim Preserve TargetString(TargetString.GetUpperBound(0) + 1)
                            End If
                            TargetString(TargetString.GetUpperBound(0)) = Ch.GetMdxCommand()
                        Next
                        If Not TargetString Is Nothing Then
                            If TargetString.Length > 0 Then
                                If TotalTargetString Is Nothing Then
                                    ReDim TotalTargetString(0)
                                Else
                                    ReDim Preserve TotalTargetString(TotalTargetString.GetUpperBound(0) + 1)
                                End If
                                If TargetString.Length = 1 Then
                                    TotalTargetString(TotalTargetString.GetUpperBound(0)) = TargetString(0)
                                Else
                                    ' Name example: hierarchy "[Product].[Cat]" becomes
                                    ' "[Product].[Cat].[MM-Product.Cat]", since brackets are
                                    ' removed only inside the suffix.
                                    Dim NewMemberName As String = PH.UniqueName
                                    NewMemberName = Replace(NewMemberName, "[", "")
                                    NewMemberName = Replace(NewMemberName, "]", "")
                                    NewMemberName = PH.UniqueName & ".[MM-" & NewMemberName & "]"
                                    Dim NewMemberMDX As String = ""
                                    NewMemberMDX &= "MEMBER|"
                                    NewMemberMDX &= NewMemberName & "|"
                                    NewMemberMDX &= "AS|"
                                    NewMemberMDX &= "'|"
                                    NewMemberMDX &= "Aggregate" & vbCrLf & "(|"
                                    NewMemberMDX &= "{|"
                                    For I As Integer = TargetString.GetLowerBound(0) To TargetString.GetUpperBound(0)
                                        If I < TargetString.GetUpperBound(0) Then
                                            NewMemberMDX &= TargetString(I) & " ,|"
                                        Else
                                            NewMemberMDX &= TargetString(I) & " |"
                                        End If
                                    Next
                                    NewMemberMDX &= "}|"
                                    NewMemberMDX &= ")|"
                                    NewMemberMDX &= "'|"
                                    ' The definition is stored as a filter member so it can be
                                    ' declared apart from the slicer; the slicer itself only gets
                                    ' the member name.
                                    Dim FilterMember As New ParserFilterMember(PH.UniqueName, NewMemberName, NewMemberMDX)
                                    mvarParserFilterMembers.Add(FilterMember)
                                    TotalTargetString(TotalTargetString.GetUpperBound(0)) = NewMemberName
                                End If
                            End If
                            ' Cleared so the next hierarchy starts a new member list;
                            ' TotalTargetString keeps growing across hierarchies.
                            TargetString = Nothing
                            TargetString = Nothing
                        End If
                    End If
                End If
            Next
        Else
            For Each PH As ParserHeirarchy In mvarParserHeirarchies
                If Not PH.ParserMembers Is Nothing Then
                    If PH.ParserMembers.Count > 0 Then
                        For Each Ch As ParserMember In PH.ParserMembers
                            If TargetString Is Nothing Then
                                ReDim TargetString(0)
                            Else
                                ReDim Preserve TargetString(TargetString.GetUpperBound(0) + 1)
                            End If
                            ' Range members are wrapped in braces so the range can sit inside the
                            ' slicer as a set.
                            If Ch.ObjectType = ParserObjectEnum.RangeMember Then
                                TargetString(TargetString.GetUpperBound(0)) = "{" & Ch.GetMdxCommand() & "}"
                            Else
                                TargetString(TargetString.GetUpperBound(0)) = Ch.GetMdxCommand()
                            End If
                        Next
                        If Not TargetString Is Nothing Then
                            If TargetString.Length > 0 Then
                                If TotalTargetString Is Nothing Then
                                    ReDim TotalTargetString(0)
                                Else
                                    ReDim Preserve TotalTargetString(TotalTargetString.GetUpperBound(0) + 1)
                                End If
                                If TargetString.Length = 1 Then
                                    TotalTargetString(TotalTargetString.GetUpperBound(0)) = TargetString(0)
                                Else
                                    ' Multiple members become an inline set such as "{|a ,|b |}|".
                                    ' The filter member records the set with an empty definition.
                                    Dim NewMemberMDX As String = "{|"
                                    For I As Integer = TargetString.GetLowerBound(0) To TargetString.GetUpperBound(0)
                                        If I < TargetString.GetUpperBound(0) Then
                                            NewMemberMDX &= TargetString(I) & " ,|"
                                        Else
                                            NewMemberMDX &= TargetString(I) & " |"
                                        End If
                                    Next
                                    NewMemberMDX &= "}|"
                                    Dim FilterMember As New ParserFilterMember(PH.UniqueName, NewMemberMDX, "")
                                    mvarParserFilterMembers.Add(FilterMember)
                                    TotalTargetString(TotalTargetString.GetUpperBound(0)) = NewMemberMDX
                                End If
                            End If
                            TargetString = Nothing
                            TargetString = Nothing
                        End If
                    End If
                End If
            Next

        End If
        ' Entries are joined with " ,|", and the last one ends with " |". For entries x and y this
        ' adds "x ,|y |".
        If Not TotalTargetString Is Nothing Then
            If TotalTargetString.Length > 0 Then
                For I As Integer = TotalTargetString.GetLowerBound(0) To TotalTargetString.GetUpperBound(0)
                    If I < TotalTargetString.GetUpperBound(0) Then
                        OutputString = OutputString & TotalTargetString(I) & " ,|"
                    Else
                        OutputString = OutputString & TotalTargetString(I) & " |"
                    End If
                Next
            End If
            TotalTargetString = Nothing
        Else
            OutputString = ""
            mvarWhereClause = OutputString
            Return mvarWhereClause
        End If

        If MyIncludeWhereCluase Then OutputString &= ")|"

        ' The finished clause is converted to multi-line text and cached in mvarWhereClause.
        mvarWhereClause = OptimizeMdxCommand(OutputString)
        Return mvarWhereClause
    End Function

#End Region

End Class
