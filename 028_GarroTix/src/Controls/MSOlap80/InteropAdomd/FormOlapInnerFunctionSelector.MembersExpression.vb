' Turns the rows of the member grid into a pipe-separated list of member and set expressions,
' returned as the dialog's parameter value. Reading the property also rebuilds two pieces of form
' state. Each row's UserData is matched by exact runtime type against six server object kinds.
' Each match adds one token to the returned list and one descriptor entry to FunctionHelperString,
' and local calculated members and sets also extend mvarWithExpression. Both side strings are
' cleared at the start of every read, so they describe only the most recent read and are current
' only after it.
Imports C1.Win.C1FlexGrid
Imports GarroTix.Connectors.MSOlap80

Namespace Controls.MSOlap80.InteropAdomd
Partial Public Class FormOlapInnerFunctionSelector
    Inherits GarroTix.Forms.FormBase.DialogPopupBaseNoTab

    ''' <summary>
    ''' Yields "" when the grid is hidden, has no rows past row 0, or holds no recognised objects.
    ''' Otherwise it yields one token per recognised row in grid order. For example, a Member
    ''' "[Product].[Bikes]", a Level "[Product].[Category]" and a LocalCalculatedSet "[MySet]" give
    ''' "[Product].[Bikes]|[Product].[Category].AllMembers|[MySet].Item(0)".
    ''' </summary>
    Public ReadOnly Property ParameterMembersExpression() As String
        Get
            Dim oTmpCollOk As Boolean

            ' Tokens are joined with "|". Each branch adds the separator only when retStr is
            ' already non-empty, so the result never starts with a pipe.
            Dim retStr As String = ""
            Dim retStrRest As String = ""

            ' Entries in the descriptor are separated by "€$€$€$€$€" and fields by "€€||€€||€€",
            ' and each field is written as KEY|=|;value.
            FunctionHelperString = "" 'Internal function descriptor

            ' Cleared on every read. Only the LocalCalculatedMember and LocalCalculatedSet
            ' branches below write it again.
            mvarWithExpression = ""

            ' A hidden grid skips all work, so both the return value and the side strings stay
            ' empty.
            If GridMembers.Visible Then
                With GridMembers
                    ' An exception from any row ends the loop and is swallowed, so the property
                    ' returns whatever tokens were gathered before the failure.
                    Try

                        If .Rows.Count > 0 Then

                            oTmpCollOk = False

                            Dim i As Integer

                            ' Row 0 is never read, so a grid whose only row is row 0 produces
                            ' nothing.
                            For i = 1 To .Rows.Count - 1

                                ' Rows without UserData add neither a token nor a separator.
                                If Not .Rows(i).UserData Is Nothing Then

                                    ' The Is comparison of Type objects needs an exact match, so
                                    ' an instance of a subclass of these types falls through every
                                    ' branch and is silently skipped.
                                    If GetType(Connectors.MSOlap80.AdomdInterop.Server.Member) Is .Rows(i).UserData.GetType() Then

                                        Dim currMember As Connectors.MSOlap80.AdomdInterop.Server.Member = _
                                                DirectCast(.Rows(i).UserData, Connectors.MSOlap80.AdomdInterop.Server.Member)

                                        If retStr <> "" Then retStr = retStr + "|"

                                        ' For a plain member the token and the descriptor's
                                        ' UNIQUENAME are both the bare unique name, and
                                        ' ISSERVERDEFINED is YES.
                                        retStr = retStr + currMember.UniqueName
                                        oTmpCollOk = True

                                        If Not Me.FunctionHelperString = "" Then
                                            Me.FunctionHelperString = Me.FunctionHelperString + "€$€$€$€$€"
                                        End If


                                        'Funciones internas adomd
                                        FunctionHelperString = FunctionHelperString + _
                                            "UNIQUENAME|=|;" + currMember.UniqueName + "€€||€€||€€" + _
                                            "UNIQUENAMETOCOMPARE|=|;" + currMember.UniqueName + "€€||€€||€€" + _
                                            "ISSERVERDEFINED|=|;YES€€||€€||€€" + _
                                            "DIMENSION|=|;" + currMember.Heirarchy.Dimension.UniqueName + "€€||€€||€€" + _
                                            "HIERARCHY|=|;" + currMember.Heirarchy.UniqueName + "€€||€€||€€" + _
                                            "NAME|=|;" + currMember.Name + "€€||€€||€€" + _
                                            "CAPTION|=|;" + currMember.Caption() + "€€||€€||€€" + _
                                            "TYPE|=|;MEMBER"

                                    ElseIf GetType(Connectors.MSOlap80.AdomdInterop.Server.RangeMember) Is .Rows(i).UserData.GetType() Then

                                        ' A range member is referenced by its aggregate unique
                                        ' name instead of its own unique name.
                                        Dim currMember As Connectors.MSOlap80.AdomdInterop.Server.RangeMember = _
                                                DirectCast(.Rows(i).UserData, Connectors.MSOlap80.AdomdInterop.Server.RangeMember)

                                        If retStr <> "" Then retStr = retStr + "|"
                                        retStr = retStr + currMember.AggregateUniqueName

                                        oTmpCollOk = True

                                        ' Drops one trailing pipe that AggregateUniqueName may
                                        ' carry. For example, retStr "A" plus "[X].[R]|" becomes
                                        ' "A|[X].[R]|" and then "A|[X].[R]". Only one pipe is
                                        ' removed.
                                        If retStr.EndsWith("|") Then retStr = retStr.Substring(0, retStr.Length - 1)

                                        Dim aux As String = currMember.AggregateUniqueName
                                        ' aux is trimmed the same way, so the descriptor's
                                        ' UNIQUENAME matches the token. Its EXPRESSION field wraps
                                        ' WithMemberExpressionOnly in AGGREGATE(...), and TYPE
                                        ' uses the literal tag exactly as written.
                                        If aux.EndsWith("|") Then aux = aux.Substring(0, aux.Length - 1)

                                        If Not Me.FunctionHelperString = "" Then
                                            Me.FunctionHelperString = Me.FunctionHelperString + "€$€$€$€$€"
                                        End If

                                        'Funciones internas adomd
                                        FunctionHelperString = FunctionHelperString + _
                                            "UNIQUENAME|=|;" + aux + "€€||€€||€€" + _
                                            "UNIQUENAMETOCOMPARE|=|;" + aux + "€€||€€||€€" + _
                                            "ISSERVERDEFINED|=|;NO€€||€€||€€" + _
                                            "EXPRESSION|=|;" + "AGGREGATE(" + currMember.WithMemberExpressionOnly + ")" + "€€||€€||€€" + _
                                            "WITH|=|;" + currMember.WithMemberExpression + "€€||€€||€€" + _
                                            "DIMENSION|=|;" + currMember.Heirarchy.Dimension.UniqueName + "€€||€€||€€" + _
                                            "HIERARCHY|=|;" + currMember.Heirarchy.UniqueName + "€€||€€||€€" + _
                                            "NAME|=|;" + currMember.Name + "€€||€€||€€" + _
                                            "CAPTION|=|;" + currMember.Caption + "€€||€€||€€" + _
                                            "TYPE|=|;RANGEMEBER"


                                    ElseIf GetType(Connectors.MSOlap80.AdomdInterop.Server.Level) Is .Rows(i).UserData.GetType() Then

                                        ' A level stands for all its members in the returned list.
                                        Dim currMember As Connectors.MSOlap80.AdomdInterop.Server.Level = _
                                                DirectCast(.Rows(i).UserData, Connectors.MSOlap80.AdomdInterop.Server.Level)

                                        If retStr <> "" Then retStr = retStr + "|"

                                        ' Only the token gets the ".AllMembers" suffix. The
                                        ' descriptor below stores the bare level name, so
                                        ' "[Product].[Category]" is returned as
                                        ' "[Product].[Category].AllMembers" but recorded as
                                        ' "[Product].[Category]".
                                        retStr = retStr + currMember.UniqueName + ".AllMembers"
                                        oTmpCollOk = True

                                        If Not Me.FunctionHelperString = "" Then
                                            Me.FunctionHelperString = Me.FunctionHelperString + "€$€$€$€$€"
                                        End If


                                        'Funciones internas adomd
                                        FunctionHelperString = FunctionHelperString + _
                                            "UNIQUENAME|=|;" + currMember.UniqueName + "€€||€€||€€" + _
                                            "UNIQUENAMETOCOMPARE|=|;" + currMember.UniqueName + "€€||€€||€€" + _
                                            "ISSERVERDEFINED|=|;YES€€||€€||€€" + _
                                            "DIMENSION|=|;" + currMember.Heirarchy.Dimension.UniqueName + "€€||€€||€€" + _
                                            "HIERARCHY|=|;" + currMember.Heirarchy.UniqueName + "€€||€€||€€" + _
                                            "NAME|=|;" + currMember.Name + "€€||€€||€€" + _
                                            "CAPTION|=|;" + currMember.Caption() + "€€||€€||€€" + _
                                            "TYPE|=|;LEVEL"

                                    ElseIf GetType(Connectors.MSOlap80.AdomdInterop.Server.CPMember) Is .Rows(i).UserData.GetType() Then

                                        ' Descriptors for CP members carry an HMU field taken from
                                        ' the hierarchy's Member, and an EXPRESSION field that is
                                        ' always empty.
                                        Dim currCPMember As Connectors.MSOlap80.AdomdInterop.Server.CPMember = _
                                                DirectCast(.Rows(i).UserData, Connectors.MSOlap80.AdomdInterop.Server.CPMember)

                                        If retStr <> "" Then retStr = retStr + "|"

                                        ' The token is the CP member's own unique name with no
                                        ' suffix.
                                        retStr = retStr + currCPMember.UniqueName
                                        oTmpCollOk = True


                                        ' The entry separator goes only between entries, never at
                                        ' the start, as in the Member, RangeMember and Level
                                        ' branches above.
                                        If Not Me.FunctionHelperString = "" Then
                                            Me.FunctionHelperString = Me.FunctionHelperString + "€$€$€$€$€"
                                        End If

                                        ' The TYPE tag defaults to CPMEMBER and depends only on
                                        ' CPMemberOption.
                                        Dim sCPMemberStringPath As String = "CPMEMBER"
                                        ' Seven listed options switch the tag to CPMEMBER_MEMBER.
                                        ' For example, coMemberSiblings gives CPMEMBER_MEMBER, and
                                        ' any option not listed keeps CPMEMBER. Or evaluates every
                                        ' comparison, which is harmless here.
                                        If currCPMember.CPMemberOption = Connectors.MSOlap80.AdomdInterop.Server.CPMember.CPOption.coHierarchyMemberSiblings _
                                                Or currCPMember.CPMemberOption = Connectors.MSOlap80.AdomdInterop.Server.CPMember.CPOption.coMemberSiblings _
                                                Or currCPMember.CPMemberOption = Connectors.MSOlap80.AdomdInterop.Server.CPMember.CPOption.coMemberUniqueNamePath _
                                                Or currCPMember.CPMemberOption = Connectors.MSOlap80.AdomdInterop.Server.CPMember.CPOption.coMemberUniqueNamePathAndLevel _
                                                Or currCPMember.CPMemberOption = Connectors.MSOlap80.AdomdInterop.Server.CPMember.CPOption.coMemberPath _
                                                Or currCPMember.CPMemberOption = Connectors.MSOlap80.AdomdInterop.Server.CPMember.CPOption.coMemberPathAndLevel _
                                                Or currCPMember.CPMemberOption = Connectors.MSOlap80.AdomdInterop.Server.CPMember.CPOption.coCurrentLevelMembersByGeneration Then
                                            sCPMemberStringPath = "CPMEMBER_MEMBER"
                                        End If

                                        ' The WITH field stores this member's own
                                        ' WithMemberExpression. Unlike the calculated-member
                                        ' branches, it is not added to mvarWithExpression.
                                        FunctionHelperString = Me.FunctionHelperString + _
                                            "UNIQUENAME|=|;" + currCPMember.UniqueName + "€€||€€||€€" + _
                                            "UNIQUENAMETOCOMPARE|=|;" + currCPMember.UniqueName + "€€||€€||€€" + _
                                            "ISSERVERDEFINED|=|;NO€€||€€||€€" + _
                                            "EXPRESSION|=|;" + "€€||€€||€€" + _
                                            "WITH|=|;" + currCPMember.WithMemberExpression + "€€||€€||€€" + _
                                            "DIMENSION|=|;" + currCPMember.Heirarchy.Dimension.UniqueName + "€€||€€||€€" + _
                                            "HIERARCHY|=|;" + currCPMember.Heirarchy.UniqueName + "€€||€€||€€" + _
                                            "HMU|=|;" + currCPMember.Heirarchy.Member.UniqueName + "€€||€€||€€" + _
                                            "NAME|=|;" + currCPMember.Name + "€€||€€||€€" + _
                                            "CAPTION|=|;" + currCPMember.Caption() + "€€||€€||€€" + _
                                            "TYPE|=|;" + sCPMemberStringPath

                                    ElseIf GetType(Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedMember) Is .Rows(i).UserData.GetType() Then

                                        ' A local calculated member also needs its WITH definition
                                        ' carried forward, so it updates mvarWithExpression before
                                        ' adding its token.
                                        Dim currLCM As Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedMember = _
                                                DirectCast(.Rows(i).UserData, Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedMember)

                                        ' Takes the current WithMemberExpression value, adds "|"
                                        ' if it is non-empty, and appends this member's
                                        ' definition. For example, "A" and "B" give "A|B". The
                                        ' result is stored in mvarWithExpression, so several
                                        ' calculated rows build a chain of definitions.
                                        Dim withExpr As String = Me.WithMemberExpression
                                        If withExpr <> "" Then withExpr = withExpr + "|"
                                        withExpr = withExpr + currLCM.WithMemberExpression
                                        Me.mvarWithExpression = withExpr

                                        If retStr <> "" Then retStr = retStr + "|"

                                        retStr = retStr + currLCM.UniqueName
                                        oTmpCollOk = True


                                        If Not Me.FunctionHelperString = "" Then
                                            Me.FunctionHelperString = Me.FunctionHelperString + "€$€$€$€$€"
                                        End If

                                        ' Here DIMENSION comes straight from the member's
                                        ' Dimension, not through its hierarchy. HMU is the parent
                                        ' member's unique name rather than the hierarchy's Member.
                                        FunctionHelperString = Me.FunctionHelperString + _
                                            "UNIQUENAME|=|;" + currLCM.UniqueName + "€€||€€||€€" + _
                                            "UNIQUENAMETOCOMPARE|=|;" + currLCM.UniqueName + "€€||€€||€€" + _
                                            "ISSERVERDEFINED|=|;NO€€||€€||€€" + _
                                            "EXPRESSION|=|;" + currLCM.Expression + "€€||€€||€€" + _
                                            "WITH|=|;" + currLCM.WithMemberExpression + "€€||€€||€€" + _
                                            "DIMENSION|=|;" + currLCM.Dimension.UniqueName + "€€||€€||€€" + _
                                            "HIERARCHY|=|;" + currLCM.Heirarchy.UniqueName + "€€||€€||€€" + _
                                            "HMU|=|;" + currLCM.ParentMember.UniqueName + "€€||€€||€€" + _
                                            "NAME|=|;" + currLCM.Name + "€€||€€||€€" + _
                                            "CAPTION|=|;" + currLCM.Caption() + "€€||€€||€€" + _
                                            "TYPE|=|;LCM"

                                    ElseIf GetType(Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedSet) Is .Rows(i).UserData.GetType() Then

                                        ' A local calculated set extends mvarWithExpression in the
                                        ' same way as the calculated-member branch above.
                                        Dim currLCS As Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedSet = _
                                                DirectCast(.Rows(i).UserData, Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedSet)

                                        Dim withExpr As String = Me.WithMemberExpression
                                        If withExpr <> "" Then withExpr = withExpr + "|"
                                        withExpr = withExpr + currLCS.WithMemberExpression
                                        Me.mvarWithExpression = withExpr

                                        ' The set is returned as its first element. The descriptor
                                        ' keeps the bare set name in UNIQUENAME, and only
                                        ' UNIQUENAMETOCOMPARE carries the ".Item(0)" suffix, so a
                                        ' consumer comparing against returned tokens should use
                                        ' that field.
                                        If retStr <> "" Then retStr = retStr + "|"
                                        'add .Item(0) member
                                        retStr = retStr + currLCS.UniqueName + ".Item(0)"
                                        oTmpCollOk = True


                                        If Not Me.FunctionHelperString = "" Then
                                            Me.FunctionHelperString = Me.FunctionHelperString + "€$€$€$€$€"
                                        End If

                                        'Funciones internas adomd
                                        FunctionHelperString = Me.FunctionHelperString + _
                                            "UNIQUENAME|=|;" + currLCS.UniqueName + "€€||€€||€€" + _
                                            "UNIQUENAMETOCOMPARE|=|;" + currLCS.UniqueName + ".Item(0)€€||€€||€€" + _
                                            "ISSERVERDEFINED|=|;NO€€||€€||€€" + _
                                            "EXPRESSION|=|;" + currLCS.Expression + "€€||€€||€€" + _
                                            "WITH|=|;" + currLCS.WithMemberExpression + "€€||€€||€€" + _
                                            "DIMENSION|=|;" + currLCS.Heirarchy.Dimension.UniqueName + "€€||€€||€€" + _
                                            "HIERARCHY|=|;" + currLCS.Heirarchy.UniqueName + "€€||€€||€€" + _
                                            "HMU|=|;" + currLCS.Heirarchy.Member.UniqueName + "€€||€€||€€" + _
                                            "NAME|=|;" + currLCS.Name + "€€||€€||€€" + _
                                            "CAPTION|=|;" + currLCS.Caption() + "€€||€€||€€" + _
                                            "TYPE|=|;LCS"

                                    End If
                                End If
                            Next
                        End If

                    Catch ex As Exception

                    End Try

                End With

            End If

            ' FunctionHelperString and mvarWithExpression have already been rebuilt by this point,
            ' so callers that need them should read them after this property.
            Return retStr

        End Get
    End Property

End Class
End Namespace
