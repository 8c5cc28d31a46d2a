' Turns the rows of GridMembers into a "|"-joined MDX member list plus a delimited helper string
' that describes each row, and reads such helper strings back to rebuild members by name.
' ParameterMembersExpression walks the grid and, as a side effect, rewrites FunctionHelperString
' and mvarWithExpression on every read. The helper string holds one record per row: records are
' split by "€$€$€$€$€", fields by "€€||€€||€€", and each field is KEY|=|;value. The two extract
' functions split mvarParserFunction.FunctionHelperExpression on those same separators. One
' returns cube members for records marked YES, and the other builds LocalCalculatedMember objects
' for the remaining records.
#Region "Imports directives"
Imports GarroTix.Commons
Imports System
Imports System.Drawing
Imports C1.Win.C1FlexGrid
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Parser
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solution
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTixMDX.Commons
#End Region

Namespace Controls.MSOlap80.InteropAdomd
Partial Public Class FormOlapFunctionSelector
    Inherits GarroTix.Forms.FormBase.DialogPopupBaseNoTab

#Region "Variables"
#End Region

#Region "Properties"

#Region "GridMembers"

#End Region

#Region "ParameterMembersExpression"

    ''' <summary>
    ''' Builds the member list from the grid rows, one "|"-separated entry per recognised row, and
    ''' fills FunctionHelperString with one matching record per entry, in the same row order.
    ''' </summary>
    Public ReadOnly Property ParameterMembersExpression() As String
        Get
            Dim oResponse As String = ""
            Dim oString As String = ""
            ' Both fields are cleared on every read, so reading this property twice rebuilds them
            ' rather than appending to them.
            FunctionHelperString = ""
            mvarWithExpression = ""

            ' When the grid is hidden, the result is "" and both fields stay cleared.
            If Me.GridMembers.Visible Then
                With Me.GridMembers
                    Dim Counter As Integer
                    Dim TracedAtLeastOneMember As Boolean

                    ' Any exception stops the loop silently, and whatever was built up to that row
                    ' is returned, with FunctionHelperString cut at the same point.
                    Try

                        If .Rows.Count > 0 Then

                            TracedAtLeastOneMember = False

                            Dim oMember As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member
                            Dim oRangeMember As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.RangeMember
                            Dim oAggregateUniqueName As String
                            Dim oLevel As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level
                            Dim oCPMember As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember

                            ' The loop starts at row 1, so row 0 is never read; a grid with only
                            ' one row yields "".
                            For Counter = 1 To .Rows.Count - 1
                                ' Rows without UserData add nothing to either string.
                                If Not (.Rows(Counter).UserData Is Nothing) Then
                                    ' Each case compares the exact runtime type with Is, so an
                                    ' object of a derived type matches no case and its row is
                                    ' skipped.
                                    Select Case True

                                        Case .Rows(Counter).UserData.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member)
                                            oMember = .Rows(Counter).UserData
                                            ' "|" goes between entries only, never in front: names
                                            ' A then B give "A|B".
                                            If oString <> "" Then oString &= "|"
                                            oString = oString & oMember.UniqueName
                                            TracedAtLeastOneMember = True
                                            ' The record separator is added only between records,
                                            ' mirroring the "|" rule for oString.
                                            If FunctionHelperString <> "" Then FunctionHelperString = FunctionHelperString & "€$€$€$€$€"
                                            ' A server member record is marked ISSERVERDEFINED YES
                                            ' with UNIQUENAMETOCOMPARE equal to UNIQUENAME. For
                                            ' [D].[M] it begins
                                            ' "UNIQUENAME|=|;[D].[M]€€||€€||€€UNIQUENAMETOCOMPARE|=|;[D].[M]".
                                            ' A value that itself contains a separator would split
                                            ' wrongly when read back.
                                            FunctionHelperString = FunctionHelperString & "UNIQUENAME|=|;" & oMember.UniqueName & "€€||€€||€€UNIQUENAMETOCOMPARE|=|;" & oMember.UniqueName & "€€||€€||€€ISSERVERDEFINED|=|;YES" & _
                                                               "€€||€€||€€DIMENSION|=|;" & oMember.Heirarchy.Dimension.UniqueName & "€€||€€||€€HIERARCHY|=|;" & oMember.Heirarchy.UniqueName & "€€||€€||€€NAME|=|;" & oMember.Name & "€€||€€||€€CAPTION|=|;" & oMember.Caption & "€€||€€||€€TYPE|=|;MEMBER"

                                        Case .Rows(Counter).UserData.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.RangeMember)
                                            oRangeMember = .Rows(Counter).UserData
                                            If oString <> "" Then oString &= "|"
                                            oString = oString & oRangeMember.AggregateUniqueName
                                            TracedAtLeastOneMember = True
                                            ' Drops one trailing "|" carried by the aggregate
                                            ' name: "A|" plus "X|" gives "A|X|", which becomes
                                            ' "A|X". Only one character is removed.
                                            If oString.EndsWith("|") Then
                                                oString = oString.Substring(0, oString.Length - 1)
                                            End If
                                            ' Changing the aggregate unique name by taking out the "|" at the end of it
                                            oAggregateUniqueName = oRangeMember.AggregateUniqueName
                                            ' The same single trailing "|" is trimmed from the
                                            ' value stored in the record, so UNIQUENAME and the
                                            ' list entry agree.
                                            If oAggregateUniqueName.EndsWith("|") Then
                                                oAggregateUniqueName = oAggregateUniqueName.Substring(0, oAggregateUniqueName.Length - 1)
                                            End If
                                            If FunctionHelperString <> "" Then FunctionHelperString = FunctionHelperString & "€$€$€$€$€"
                                            ' Range records are marked NO and carry both
                                            ' EXPRESSION and WITH. Their TYPE tag is spelled
                                            ' "RANGEMEBER", and the readers in this file compare
                                            ' TYPE only against "LCS".
                                            FunctionHelperString = FunctionHelperString & "UNIQUENAME|=|;" & oAggregateUniqueName & "€€||€€||€€UNIQUENAMETOCOMPARE|=|;" & oAggregateUniqueName & "€€||€€||€€ISSERVERDEFINED|=|;NO" & _
                               "€€||€€||€€EXPRESSION|=|;" & oRangeMember.WithMemberExpressionOnly & "€€||€€||€€WITH|=|;" & oRangeMember.WithMemberExpression & "€€||€€||€€DIMENSION|=|;" & oRangeMember.Heirarchy.Dimension.UniqueName & _
                               "€€||€€||€€HIERARCHY|=|;" & oRangeMember.Heirarchy.UniqueName & "€€||€€||€€NAME|=|;" & oRangeMember.Name & "€€||€€||€€CAPTION|=|;" & oRangeMember.Caption & "€€||€€||€€TYPE|=|;RANGEMEBER"

                                        ' A level enters the list as its unique name plus
                                        ' ".AllMembers", for example [D].[L].AllMembers, while its
                                        ' record keeps the bare level name and is marked YES.
                                        Case .Rows(Counter).UserData.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level)
                                            oLevel = .Rows(Counter).UserData
                                            If oString <> "" Then oString &= "|"
                                            oString = oString & oLevel.UniqueName & ".AllMembers"
                                            TracedAtLeastOneMember = True
                                            If FunctionHelperString <> "" Then FunctionHelperString = FunctionHelperString & "€$€$€$€$€"
                                            FunctionHelperString = FunctionHelperString & "UNIQUENAME|=|;" & oLevel.UniqueName & "€€||€€||€€UNIQUENAMETOCOMPARE|=|;" & oLevel.UniqueName & "€€||€€||€€ISSERVERDEFINED|=|;YES" & _
                               "€€||€€||€€DIMENSION|=|;" & oLevel.Heirarchy.Dimension.UniqueName & "€€||€€||€€HIERARCHY|=|;" & oLevel.Heirarchy.UniqueName & "€€||€€||€€NAME|=|;" & oLevel.Name & "€€||€€||€€CAPTION|=|;" & oLevel.Caption & "€€||€€||€€TYPE|=|;LEVEL"

                                        ' Calculated-point records are marked NO and also carry
                                        ' HMU, taken from the hierarchy's member.
                                        Case .Rows(Counter).UserData.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember)
                                            oCPMember = .Rows(Counter).UserData
                                            If oString <> "" Then oString &= "|"
                                            oString = oString & oCPMember.UniqueName
                                            TracedAtLeastOneMember = True
                                            If FunctionHelperString <> "" Then FunctionHelperString = FunctionHelperString & "€$€$€$€$€"
                                            ' EXPRESSION is written empty here; the readers ignore
                                            ' empty values, so a rebuilt object keeps whatever
                                            ' Expression it starts with.
                                            FunctionHelperString = FunctionHelperString & "UNIQUENAME|=|;" & oCPMember.UniqueName & "€€||€€||€€UNIQUENAMETOCOMPARE" & "|=|;" & oCPMember.UniqueName & "€€||€€||€€ISSERVERDEFINED|=|;NO€€||€€||€€EXPRESSION|=|;€€||€€||€€WITH|=|;" & oCPMember.WithMemberExpression & _
                                                 "€€||€€||€€DIMENSION|=|;" & oCPMember.Heirarchy.Dimension.UniqueName & "€€||€€||€€HIERARCHY|=|;" & oCPMember.Heirarchy.UniqueName & "€€||€€||€€HMU|=|;" & oCPMember.Heirarchy.Member.UniqueName & "€€||€€||€€NAME|=|;" & oCPMember.Name & "€€||€€||€€CAPTION|=|;" & oCPMember.Caption & "€€||€€||€€TYPE|=|;CPMEMBER"

                                        ' For a local calculated member, mvarWithExpression is
                                        ' replaced by Me.WithMemberExpression, a "|" and this
                                        ' member's WITH text. Each such row assigns the field
                                        ' again rather than appending to it.
                                        Case .Rows(Counter).UserData.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedMember)
                                            Dim CoiMember As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedMember
                                            CoiMember = .Rows(Counter).UserData
                                            Dim WithPartExpr As String
                                            WithPartExpr = Me.WithMemberExpression
                                            If WithPartExpr <> "" Then WithPartExpr &= "|"
                                            WithPartExpr &= CoiMember.WithMemberExpression
                                            mvarWithExpression = WithPartExpr
                                            If oString <> "" Then oString &= "|"
                                            oString = oString & CoiMember.UniqueName
                                            TracedAtLeastOneMember = True
                                            If FunctionHelperString <> "" Then FunctionHelperString = FunctionHelperString & "€$€$€$€$€"
                                            ' The DIMENSION value comes from the member's own
                                            ' Dimension, and HMU comes from its ParentMember
                                            ' rather than from the hierarchy.
                                            FunctionHelperString = FunctionHelperString & "UNIQUENAME|=|;" & CoiMember.UniqueName & "" & "€€||€€||€€UNIQUENAMETOCOMPARE" & "|=|;" & CoiMember.UniqueName & "€€||€€||€€ISSERVERDEFINED|=|;NO€€||€€||€€EXPRESSION|=|;" & CoiMember.Expression & "€€||€€||€€WITH|=|;" & CoiMember.WithMemberExpression & "€€||€€||€€DIMENSION|=|;" & CoiMember.Dimension.UniqueName & "€€||€€||€€HIERARCHY|=|;" & _
                                                CoiMember.Heirarchy.UniqueName & "€€||€€||€€HMU|=|;" & CoiMember.ParentMember.UniqueName & "€€||€€||€€NAME|=|;" & CoiMember.Name & "€€||€€||€€CAPTION|=|;" & CoiMember.Caption & "€€||€€||€€TYPE|=|;LCM"

                                        ' A local set enters the list as its unique name plus
                                        ' ".Item(0)", so it is used as its first item. The same
                                        ' suffix goes into UNIQUENAMETOCOMPARE but not into
                                        ' UNIQUENAME.
                                        Case .Rows(Counter).UserData.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedSet)
                                            Dim CoiSet As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedSet
                                            CoiSet = .Rows(Counter).UserData
                                            Dim WithPartExpr As String
                                            WithPartExpr = Me.WithMemberExpression
                                            If WithPartExpr <> "" Then WithPartExpr &= "|"
                                            WithPartExpr &= CoiSet.WithMemberExpression
                                            mvarWithExpression = WithPartExpr
                                            If oString <> "" Then oString &= "|"
                                            oString = oString & CoiSet.UniqueName & ".Item(0)"
                                            TracedAtLeastOneMember = True
                                            If FunctionHelperString <> "" Then FunctionHelperString = FunctionHelperString & "€$€$€$€$€"
                                            ' The record is tagged LCS, and
                                            ' ExtractDefinitionFromHelperString_Newversion skips
                                            ' such records before comparing names.
                                            FunctionHelperString = FunctionHelperString & "UNIQUENAME|=|;" & CoiSet.UniqueName & "€€||€€||€€UNIQUENAMETOCOMPARE|=|;" & CoiSet.UniqueName & ".Item(0)€€||€€||€€ISSERVERDEFINED|=|;NO€€||€€||€€EXPRESSION|=|;" & CoiSet.Expression & "€€||€€||€€WITH|=|;" & CoiSet.WithMemberExpression & "€€||€€||€€DIMENSION|=|;" & CoiSet.Heirarchy.Dimension.UniqueName & "€€||€€||€€HIERARCHY|=|;" & _
                                                CoiSet.Heirarchy.UniqueName & "€€||€€||€€HMU|=|;" & CoiSet.Heirarchy.Member.UniqueName & "€€||€€||€€NAME|=|;" & CoiSet.Name & "€€||€€||€€CAPTION|=|;" & CoiSet.Caption & "€€||€€||€€TYPE|=|;LCS"

                                    End Select
                                End If
                            Next

                        End If

                    Catch ex As Exception

                    End Try
                End With
            End If

            ' Returns "" when the grid is hidden, empty, has no recognised rows or fails on its
            ' first row.
            Return oString

        End Get
    End Property

#End Region

#End Region

#Region "Functions"

#Region "ExtractDefinitionFromHelperString_Newversion_ServerMember"

    ''' <summary>
    ''' Looks for a record marked ISSERVERDEFINED YES whose UNIQUENAME equals NameString, ignoring
    ''' case, and asks MyCube for the member with that name. It returns Nothing when no record
    ''' matches.
    ''' </summary>
    Private Function ExtractDefinitionFromHelperString_Newversion_ServerMember(ByVal NameString As String, ByVal MyCube As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Cube) As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member
        Dim oResponse As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedMember = Nothing
        Dim oHelperString As String = mvarParserFunction.FunctionHelperExpression
        ' A helper string without the key holds no records to search, so the function returns at
        ' once.
        If oHelperString.Contains("ISSERVERDEFINED") = False Then Return Nothing
        Dim oItems() As String = Split(oHelperString, "€$€$€$€$€")
        If oItems.Length < 1 Then Return Nothing
        Try
            Dim strISSERVERDEFINED As String = "NO"
            Dim strUniqueName As String
            For Each oStringItem In oItems
                Dim oStringPartItems() As String
                oStringPartItems = Split(oStringItem, "€€||€€||€€")

                ' The value is reset for each record, so a record lacking the key counts as NO and
                ' is skipped.
                strISSERVERDEFINED = "NO"
                For Each itm In oStringPartItems
                    Dim oInnerItems() As String = Split(itm, "|=|;")
                    ' "ISSERVERDEFINED|=|;YES" splits into exactly two parts. A value containing
                    ' "|=|;" gives more parts and an empty value fails the next test, so both are
                    ' ignored.
                    If oInnerItems.Length = 2 Then
                        If String.IsNullOrEmpty(oInnerItems(1)) = False Then
                            If oInnerItems(0) = "ISSERVERDEFINED" Then
                                strISSERVERDEFINED = oInnerItems(1)
                                Exit For
                            End If
                        End If
                    End If
                Next
                ' Records marked "NO" are skipped.
                If strISSERVERDEFINED = "NO" Then Continue For

                ' The unique name is searched again from the first field of the same record.
                strUniqueName = ""
                For Each itm In oStringPartItems
                    Dim oInnerItems() As String = Split(itm, "|=|;")
                    If oInnerItems.Length = 2 Then
                        If String.IsNullOrEmpty(oInnerItems(1)) = False Then
                            If oInnerItems(0) = "UNIQUENAME" Then
                                strUniqueName = oInnerItems(1)
                                Exit For
                            End If
                        End If
                    End If
                Next
                ' A YES record without a UNIQUENAME ends the whole search with Nothing, even when
                ' a later record would match.
                If String.IsNullOrEmpty(strUniqueName) Then Return Nothing

                ' The comparison uses UNIQUENAME, not UNIQUENAMETOCOMPARE, after upper-casing both
                ' sides, so "[d].[m]" matches "[D].[M]".
                If strUniqueName.ToUpper = NameString.ToUpper Then
                    ' The first matching record wins, and its result is whatever
                    ' MemberFromUniqueName returns for that name.
                    Return MyCube.MemberFromUniqueName(strUniqueName)
                End If

            Next
        Catch ex As Exception
            ' On any exception an error box is shown and the function falls through to return
            ' Nothing.
            MessageBox.Show("Failed to reconstruct calculated member inside function.", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        ' Reached when no YES record matches NameString.
        Return Nothing
    End Function

#End Region

#Region "ExtractDefinitionFromHelperString_Newversion"

    ''' <summary>
    ''' Rebuilds a LocalCalculatedMember from the first record that is not marked YES, is not tagged
    ''' LCS and has a UNIQUENAMETOCOMPARE equal to NameString, ignoring case.
    ''' </summary>
    Private Function ExtractDefinitionFromHelperString_Newversion(ByVal NameString As String, ByVal MyCube As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Cube) As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedMember
        Dim oResponse As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedMember = Nothing
        Dim oHelperString As String = mvarParserFunction.FunctionHelperExpression
        Dim strUniqueNameToCompare As String = ""
        Dim strTypeString As String = ""
        Dim TracedAtLeastOneProperty As Boolean
        ' Returns at once when the helper string holds no ISSERVERDEFINED key, as the
        ' server-member search does.
        If oHelperString.Contains("ISSERVERDEFINED") = False Then Return Nothing
        Dim oItems() As String = Split(oHelperString, "€$€$€$€$€")
        If oItems.Length < 1 Then Return Nothing
        Try
            For Each oStringItem In oItems
                Dim oStringPartItems() As String
                oStringPartItems = Split(oStringItem, "€€||€€||€€")

                Dim strHierarchyNameString As String = ""
                ' Per-record state is reset so values from an earlier record cannot leak into the
                ' next one.
                TracedAtLeastOneProperty = False
                strUniqueNameToCompare = ""
                strTypeString = ""
                For Each itm In oStringPartItems
                    Dim oInnerItems() As String = Split(itm, "|=|;")
                    If oInnerItems.Length = 2 Then
                        If String.IsNullOrEmpty(oInnerItems(1)) = False Then
                            If oInnerItems(0) = "ISSERVERDEFINED" Then
                                ' Only the exact value "YES" marks a record as server defined. NO,
                                ' a missing key or any other value sends the record to be rebuilt.
                                If oInnerItems(1) = "YES" Then
                                    TracedAtLeastOneProperty = True
                                End If
                                Exit For
                            End If
                        End If
                    End If
                Next

                ' Server-defined records are left to
                ' ExtractDefinitionFromHelperString_Newversion_ServerMember and produce nothing
                ' here.
                If TracedAtLeastOneProperty Then

                Else
                    For Each itm In oStringPartItems
                        Dim oInnerItems() As String = Split(itm, "|=|;")
                        If oInnerItems.Length = 2 Then
                            If String.IsNullOrEmpty(oInnerItems(1)) = False Then
                                ' The hierarchy is needed first, because the rebuilt member is
                                ' anchored on one of its members.
                                If oInnerItems(0) = "HIERARCHY" Then
                                    strHierarchyNameString = oInnerItems(1)
                                    Exit For
                                End If
                            End If
                        End If
                    Next
                    Dim oMyHeirarchy As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy = Nothing
                    ' An empty or unknown HIERARCHY value leaves the hierarchy as Nothing, and the
                    ' record is skipped.
                    If strHierarchyNameString <> "" Then oMyHeirarchy = MyCube.HeirarchyFromUniqueName(strHierarchyNameString)
                    If oMyHeirarchy Is Nothing Then GoTo MySkip
                    Dim oItemMember As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member
                    ' The anchor member is looked up from the HierarchyDefaultMember of the
                    ' hierarchy's first level, so the hierarchy must expose at least one level.
                    oItemMember = MyCube.MemberFromUniqueName(oMyHeirarchy.Levels(0).HierarchyDefaultMember)
                    If oItemMember Is Nothing Then GoTo MySkip
                    ' A new object is created for each candidate record, including records that
                    ' later fail the name test.
                    oResponse = New GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedMember(oItemMember)
                    ' Only UNIQUENAME, CAPTION, NAME and EXPRESSION are applied to the object. The
                    ' loop has no Exit, so a repeated key leaves its later value in place.
                    For Each itm In oStringPartItems
                        Dim oInnerItems() As String = Split(itm, "|=|;")
                        If oInnerItems.Length = 2 Then
                            If String.IsNullOrEmpty(oInnerItems(1)) = False Then
                                If oInnerItems(0) = "UNIQUENAME" Then
                                    oResponse.UniqueName = oInnerItems(1)
                                ElseIf oInnerItems(0) = "CAPTION" Then
                                    oResponse.Caption = oInnerItems(1)
                                ElseIf oInnerItems(0) = "NAME" Then
                                    oResponse.Name = oInnerItems(1)
                                ElseIf oInnerItems(0) = "EXPRESSION" Then
                                    oResponse.Expression = oInnerItems(1)
                                ElseIf oInnerItems(0) = "UNIQUENAMETOCOMPARE" Then
                                    strUniqueNameToCompare = oInnerItems(1)
                                ElseIf oInnerItems(0) = "TYPE" Then
                                    strTypeString = oInnerItems(1)
                                End If
                            End If
                        End If
                    Next
                    ' LCS records are never returned, because their compare name carries the
                    ' ".Item(0)" suffix.
                    If strTypeString = "LCS" Then GoTo MySkip
                    ' Records tagged RANGEMEBER or CPMEMBER can also match here, and they come
                    ' back rebuilt as a LocalCalculatedMember.
                    If strUniqueNameToCompare.ToUpper = NameString.ToUpper Then Return oResponse
' Jump target that ends the current record so the loop moves on to the next one.
MySkip:
                End If
            Next
        Catch ex As Exception
            ' On error a message is shown and Nothing is returned.
            MessageBox.Show("Failed to reconstruct calculated member inside function.", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        ' Reached when no record matches or after an error message has been shown.
        Return Nothing
    End Function

#End Region

#End Region

End Class
End Namespace
