' Builds the calculated-member expressions to carry along when a member is copied from the cube
' player, and routes the Ctrl+C shortcut into the shared copy-special handler.
' ExtractWithExpression finds the first query with-member whose name matches the given server
' member. It then appends any other with-members that the matched expression names.
' OnCopySpecial_CTRL_C sets the IsSenderFormMain flag only for the length of its OnCopySpecial
' call.
#Region "Imports"


Imports adomd = GarroTix.Connectors.MSOlap80.AdomdInterop
Imports ServerAdomd = GarroTix.Connectors.MSOlap80.AdomdBase


#Region "Copy Special Options"

Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Control.CopySpecialOptions

#End Region

#End Region

Namespace Controls.MSOlap80.InteropAdomd

Partial Public Class CubePlayerTableSource

    Inherits CubePlayerBaseSource

    Implements GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.IQueryGridSyle

#Region "Members"

#Region "#Region_CopyPaste_members"

#End Region

#End Region

#Region "#Region_CopyPaste - Stolen from cube player grid source, it's entry point. :( "

    ''' <summary>
    ''' Returns a pipe-terminated list of with-member expressions, or an empty string when no
    ''' with-member in myQueryClipBoardMember matches mm. For example, a matched
    ''' "Sum([Measures].[X])" plus a with-member named [Measures].[X] yields
    ''' "Sum([Measures].[X])|exprX|".
    ''' </summary>
    Private Function ExtractWithExpression(ByVal myQueryClipBoardMember As adomd.QueryContext.QueryClipBoardMember, ByVal mm As adomd.Server.Member) As String
        Dim tempWithMembers As String = ""
        Dim tempWithMembers1 As String = ""
        Dim tempWithMembersExists As Boolean = False
        ' Each name is compared in three forms: the raw unique name and the two results of
        ' PrepareNameWithoutBRackets and PrepareJustNameWithoutBRackets. All comparisons use
        ' ToUpper, so they ignore case.
        Dim tempMemUniqueName As String = PrepareNameWithoutBRackets(CType(mm, adomd.Server.BaseObject).UniqueName)
        Dim tempMemUniqueNameLast As String = PrepareJustNameWithoutBRackets(CType(mm, adomd.Server.BaseObject).UniqueName)
        Dim tempWithMemberUniqueName As String = ""
        Dim tempWithMemberUniqueNameLast As String = ""
        'Here find what for WithMember ILTCW080
        For Each myQueryWithMember As adomd.QueryContext.QueryWithMember In myQueryClipBoardMember.WithMembers
            ' Derived forms of the with-member's name, built on each pass so the nine-way
            ' comparison below can match in either direction.
            tempWithMemberUniqueName = PrepareNameWithoutBRackets(myQueryWithMember.UniqueName)
            tempWithMemberUniqueNameLast = PrepareJustNameWithoutBRackets(myQueryWithMember.UniqueName)
            ' Matches when any form of mm's name equals any form of this with-member's name. A
            ' derived form of mm that is null or empty is ignored rather than compared.
            If CType(mm, adomd.Server.BaseObject).UniqueName.ToUpper = myQueryWithMember.UniqueName.ToUpper Or
                (Not String.IsNullOrEmpty(tempMemUniqueName) AndAlso tempMemUniqueName.ToUpper = myQueryWithMember.UniqueName.ToUpper) Or
                 (Not String.IsNullOrEmpty(tempMemUniqueNameLast) AndAlso tempMemUniqueNameLast.ToUpper = myQueryWithMember.UniqueName.ToUpper) Or
                 CType(mm, adomd.Server.BaseObject).UniqueName.ToUpper = tempWithMemberUniqueName.ToUpper Or
                (Not String.IsNullOrEmpty(tempMemUniqueName) AndAlso tempMemUniqueName.ToUpper = tempWithMemberUniqueName.ToUpper) Or
                 (Not String.IsNullOrEmpty(tempMemUniqueNameLast) AndAlso tempMemUniqueNameLast.ToUpper = tempWithMemberUniqueName.ToUpper) Or
                 CType(mm, adomd.Server.BaseObject).UniqueName.ToUpper = tempWithMemberUniqueNameLast.ToUpper Or
                (Not String.IsNullOrEmpty(tempMemUniqueName) AndAlso tempMemUniqueName.ToUpper = tempWithMemberUniqueNameLast.ToUpper) Or
                 (Not String.IsNullOrEmpty(tempMemUniqueNameLast) AndAlso tempMemUniqueNameLast.ToUpper = tempWithMemberUniqueNameLast.ToUpper) Then
                tempWithMembers += myQueryWithMember.Expression + "|"
                tempWithMembersExists = True
                ' Only the first matching with-member is taken, so duplicates further down the
                ' list add nothing here.
                Exit For
            End If
        Next
        ' Dependent with-members are looked for only once a primary match exists, which keeps the
        ' result empty for members with no calculated definition.
        If tempWithMembersExists Then
            For Each myQueryWithMember As adomd.QueryContext.QueryWithMember In myQueryClipBoardMember.WithMembers
                tempWithMemberUniqueName = PrepareNameWithoutBRackets(myQueryWithMember.UniqueName)
                tempWithMemberUniqueNameLast = PrepareJustNameWithoutBRackets(myQueryWithMember.UniqueName)
                ' Skips the matched member itself by requiring every form pair to differ. This
                ' also requires both derived forms of mm to be non-empty, so nothing is added when
                ' either is empty.
                If myQueryWithMember.UniqueName.ToUpper <> CType(mm, adomd.Server.BaseObject).UniqueName.ToUpper AndAlso
                        Not String.IsNullOrEmpty(tempMemUniqueName) AndAlso tempMemUniqueName.ToUpper <> myQueryWithMember.UniqueName.ToUpper AndAlso
                        Not String.IsNullOrEmpty(tempMemUniqueNameLast) AndAlso myQueryWithMember.UniqueName.ToUpper <> tempMemUniqueNameLast.ToUpper AndAlso
                        tempWithMemberUniqueName.ToUpper <> CType(mm, adomd.Server.BaseObject).UniqueName.ToUpper AndAlso
                        Not String.IsNullOrEmpty(tempMemUniqueName) AndAlso tempMemUniqueName.ToUpper <> tempWithMemberUniqueName.ToUpper AndAlso
                        Not String.IsNullOrEmpty(tempMemUniqueNameLast) AndAlso tempWithMemberUniqueName.ToUpper <> tempMemUniqueNameLast.ToUpper AndAlso
                        tempWithMemberUniqueNameLast.ToUpper <> CType(mm, adomd.Server.BaseObject).UniqueName.ToUpper AndAlso
                        Not String.IsNullOrEmpty(tempMemUniqueName) AndAlso tempMemUniqueName.ToUpper <> tempWithMemberUniqueNameLast.ToUpper AndAlso
                        Not String.IsNullOrEmpty(tempMemUniqueNameLast) AndAlso tempWithMemberUniqueNameLast.ToUpper <> tempMemUniqueNameLast.ToUpper Then
                    ' A with-member is included when the text gathered so far contains its unique
                    ' name or one of its derived forms. The text is the single matched expression,
                    ' because additions go to tempWithMembers1. Only direct references are
                    ' followed, not references of references.
                    If (tempWithMembers.ToUpper.Contains(myQueryWithMember.UniqueName.ToUpper)) Or
                        (Not String.IsNullOrEmpty(tempMemUniqueName) AndAlso tempMemUniqueName.ToUpper <> myQueryWithMember.UniqueName.ToUpper AndAlso
                         (tempWithMembers.ToUpper.Contains(myQueryWithMember.UniqueName.ToUpper) Or
                          tempWithMembers.ToUpper.Contains(tempWithMemberUniqueName.ToUpper) Or
                          tempWithMembers.ToUpper.Contains(tempWithMemberUniqueNameLast.ToUpper))) Or
                         (Not String.IsNullOrEmpty(tempMemUniqueNameLast) AndAlso tempMemUniqueNameLast.ToUpper <> myQueryWithMember.UniqueName.ToUpper AndAlso
                         (tempWithMembers.ToUpper.Contains(myQueryWithMember.UniqueName.ToUpper) Or
                          tempWithMembers.ToUpper.Contains(tempWithMemberUniqueName.ToUpper) Or
                          tempWithMembers.ToUpper.Contains(tempWithMemberUniqueNameLast.ToUpper))) Then
                        ' Collected separately so that the Contains tests above keep checking
                        ' against the primary expression alone.
                        tempWithMembers1 += myQueryWithMember.Expression + "|"
                    End If
                End If
            Next
        End If
        ' The primary expression always comes first, with dependents after it in collection order.
        If Not String.IsNullOrEmpty(tempWithMembers) Then
            If Not String.IsNullOrEmpty(tempWithMembers1) Then
                tempWithMembers += tempWithMembers1
            End If
        End If
        Return tempWithMembers
    End Function 'ExtractWithExpression

    ''' <summary>
    ''' Handler for the Ctrl+C shortcut. It reuses OnCopySpecial and marks the call as coming from
    ''' the main form.
    ''' </summary>
    Public Sub OnCopySpecial_CTRL_C(ByVal sender As Object, ByVal e As System.EventArgs)

        ' OnCopySpecial reads this flag while it runs, so it has to be set before the call.
        Me.IsSenderFormMain = True
        Me.OnCopySpecial(sender, e)
        ' Resets the flag so later copy-special calls from other senders do not see True.
        Me.IsSenderFormMain = False

    End Sub

#End Region

End Class 'CubePlayerTableSource

End Namespace
