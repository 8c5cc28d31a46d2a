' Given the name of a calculated member, walks the WITH clause of the parsed query in MDX_Document
' to find the other WITH members and sets that its definition depends on, following references up
' to two levels deep. It returns their definition texts separated by line breaks. At each level,
' MemberExpression_prosireni collects names from a definition's formulas, and only names that the
' WITH clause itself declares are kept. Names are matched through CompareUniqueNames on the full,
' bracketless and bare forms made by PrepareNameWithoutBRackets and
' PrepareJustNameWithoutBRackets. Each definition found is recorded in the instance field
' withMemberCollection and passed to ExtractWithMemberExpression_Expression, so calls made earlier
' change what later calls return.
Option Strict On
Option Explicit On

Imports GarroTix.Common.Tooltips
Imports GarroTix.CP3.Expressions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports C1.Win.C1FlexGrid
Imports GarroTix.Strings
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.Dialogs.Documents
Imports GarroTix.Orion.Core
Imports GarroTix.Common


Namespace Controls.MSOlap80.InteropAdomd

    Partial Public Class CubePlayerTableSource
        Inherits CubePlayerBaseSource

#Region "Variables"

#End Region

        ''' <summary>
        ''' Returns "" when mm matches no WITH member, when it matches only a WITH set, or when
        ''' every related definition is already in withMemberCollection.
        ''' </summary>
        Private Function ExtractWithMemberrelatedmembers(ByVal mm As String) As String
            Dim CompareNames As CPStrings = New CPStrings
            Dim quotedfunctionnodename As String
            Dim quotedfunctionnodeitem As Expression
            Dim CompareNames_2 As CPStrings = New CPStrings
            Dim withnode_2 As CPStrings = New CPStrings
            Dim index As Integer = -1
            Dim IsWith As Boolean = False
            Dim uniquenametomatch, pojednostavljeneuniquename, strMember1, jednostavnoime, strMember2 As String
            Dim cWithMembers As CPStrings
            ' The three forms of the target name are computed once and reused by every
            ' CompareUniqueNames call against the target, so a match can succeed on the full,
            ' bracketless or bare form.
            uniquenametomatch = mm
            strMember1 = PrepareNameWithoutBRackets(mm)
            jednostavnoime = PrepareJustNameWithoutBRackets(mm)
            strMember2 = ""
            pojednostavljeneuniquename = ""
            cWithMembers = New CPStrings
            Try
                Dim expr As Expression
                Dim withnodename As String
                ' Only the direct arguments of the WITH clause are scanned, and argument types
                ' other than WithMemberExpression and WithSetExpression are ignored.
                For Each expr In CType(MDX_Document.WithExpression, ExpressionWithArguments).Arguments
                    If expr.GetType Is GetType(WithMemberExpression) Then
                        ' Finds the WITH member whose name matches the target; its formulas give
                        ' the first-level references.
                        If CompareUniqueNames(CType(expr, WithMemberExpression).NameExpression.Expression, uniquenametomatch, strMember1, jednostavnoime) Then
                            IsWith = True
                            index = DirectCast(CType(expr, WithMemberExpression), Expression).Start

                            ' Only QuotedFunctionExpression and WithSetExpression arguments of the
                            ' matched member are searched, and both kinds feed CompareNames, the
                            ' raw first-level list.
                            For Each quotedfunctionnodeitem In CType(expr, WithMemberExpression).Arguments
                                quotedfunctionnodename = ""
                                If quotedfunctionnodeitem.GetType Is GetType(QuotedFunctionExpression) Then
                                    MemberExpression_prosireni(quotedfunctionnodeitem, CompareNames)
                                ElseIf quotedfunctionnodeitem.GetType Is GetType(WithSetExpression) Then
                                    MemberExpression_prosireni(quotedfunctionnodeitem, CompareNames)
                                End If
                            Next

                            Dim CompareNames_3 As CPStrings
                            CompareNames_3 = New CPStrings

                            Dim unm As String
                            ' First-level filter: a collected name reaches CompareNames_3 only if
                            ' some WITH member or set is declared under a matching name; names
                            ' with no WITH declaration are dropped here.
                            For Each unm In CompareNames
                                For Each expr2 As Expression In CType(MDX_Document.WithExpression, ExpressionWithArguments).Arguments
                                    If expr2.GetType Is GetType(WithMemberExpression) Then
                                        strMember2 = PrepareNameWithoutBRackets(CType(expr2, WithMemberExpression).NameExpression.Expression)
                                        pojednostavljeneuniquename = PrepareJustNameWithoutBRackets(CType(expr2, WithMemberExpression).NameExpression.Expression)
                                        If CompareUniqueNames(unm, CType(expr2, WithMemberExpression).NameExpression.Expression, strMember2, pojednostavljeneuniquename) Then
                                            ' Trimming before the Contains check makes "Y" and " Y
                                            ' " count as one entry.
                                            If Not CompareNames_3.Contains(unm.Trim) Then CompareNames_3.Add(unm.Trim)
                                        End If
                                    ElseIf expr2.GetType Is GetType(WithSetExpression) Then
                                        strMember2 = PrepareNameWithoutBRackets(CType(expr2, WithSetExpression).NameExpression.Expression)
                                        pojednostavljeneuniquename = PrepareJustNameWithoutBRackets(CType(expr2, WithSetExpression).NameExpression.Expression)
                                        If CompareUniqueNames(unm, CType(expr2, WithSetExpression).NameExpression.Expression, strMember2, pojednostavljeneuniquename) Then
                                            If Not CompareNames_3.Contains(unm.Trim) Then CompareNames_3.Add(unm.Trim)
                                        End If
                                    End If
                                Next
                            Next
                            Dim unm_2 As String


                            ' Second level: each kept name is looked up again and the formulas of
                            ' its declaration are scanned into CompareNames_2, so dependencies of
                            ' dependencies are reached; names referenced only deeper than this are
                            ' not followed.
                            For Each unm_2 In CompareNames_3

                                For Each expr2 As Expression In CType(MDX_Document.WithExpression, ExpressionWithArguments).Arguments
                                    If expr2.GetType Is GetType(WithMemberExpression) Then
                                        strMember2 = PrepareNameWithoutBRackets(CType(expr2, WithMemberExpression).NameExpression.Expression)
                                        pojednostavljeneuniquename = PrepareJustNameWithoutBRackets(CType(expr2, WithMemberExpression).NameExpression.Expression)
                                        If CompareUniqueNames(unm_2, CType(expr2, WithMemberExpression).NameExpression.Expression, strMember2, pojednostavljeneuniquename) Then
                                            ' Uses the same argument filter as for the target
                                            ' member, applied to the dependency's own arguments;
                                            ' the set branch below does the same for WITH sets.
                                            For Each quotedfunctionNode As Expression In CType(CType(expr2, WithMemberExpression), ExpressionWithArguments).Arguments
                                                withnodename = ""
                                                If quotedfunctionNode.GetType Is GetType(QuotedFunctionExpression) Then
                                                    MemberExpression_prosireni(quotedfunctionNode, CompareNames_2)
                                                ElseIf quotedfunctionNode.GetType Is GetType(WithSetExpression) Then
                                                    MemberExpression_prosireni(quotedfunctionNode, CompareNames_2)
                                                End If
                                            Next
                                        End If
                                    ElseIf expr2.GetType Is GetType(WithSetExpression) Then
                                        strMember2 = PrepareNameWithoutBRackets(CType(expr2, WithSetExpression).NameExpression.Expression)
                                        pojednostavljeneuniquename = PrepareJustNameWithoutBRackets(CType(expr2, WithSetExpression).NameExpression.Expression)
                                        If CompareUniqueNames(unm_2, CType(expr2, WithSetExpression).NameExpression.Expression, strMember2, pojednostavljeneuniquename) Then
                                            For Each quotedfunctionNode As Expression In CType(CType(expr2, WithSetExpression), ExpressionWithArguments).Arguments
                                                withnodename = ""
                                                If quotedfunctionNode.GetType Is GetType(QuotedFunctionExpression) Then
                                                    MemberExpression_prosireni(quotedfunctionNode, CompareNames_2)
                                                ElseIf quotedfunctionNode.GetType Is GetType(WithSetExpression) Then
                                                    MemberExpression_prosireni(quotedfunctionNode, CompareNames_2)
                                                End If
                                            Next
                                        End If
                                    End If
                                Next
                            Next
                            ' First-level names are appended after the second-level ones, so the
                            ' combined list holds both levels, each name once.
                            For Each unm_4 As String In CompareNames_3
                                If Not CompareNames_2.Contains(unm_4) Then CompareNames_2.Add(unm_4)
                            Next
                            ' Walking from the end lets RemoveAt drop entries without shifting the
                            ' ones still to be checked; e.g. for [A, X, B] with X the target,
                            ' index 2 keeps B, index 1 removes X and index 0 keeps A. This keeps a
                            ' reference back to the target out of its own result.
                            Dim newindex1 As Integer = CompareNames_2.Count - 1
                            While newindex1 >= 0
                                If CompareUniqueNames(CompareNames_2(newindex1), uniquenametomatch, strMember1, jednostavnoime) Then
                                    CompareNames_2.RemoveAt(newindex1)
                                End If
                                newindex1 -= 1
                            End While

                            ' Names referenced at either level are kept only if the WITH
                            ' clause declares them as a member or a set. Each trimmed name is
                            ' added once.
                            For Each unm_3 As String In CompareNames_2
                                For Each expr2 As Expression In CType(MDX_Document.WithExpression, ExpressionWithArguments).Arguments
                                    If expr2.GetType Is GetType(WithMemberExpression) Then
                                        strMember2 = PrepareNameWithoutBRackets(CType(expr2, WithMemberExpression).NameExpression.Expression)
                                        pojednostavljeneuniquename = PrepareJustNameWithoutBRackets(CType(expr2, WithMemberExpression).NameExpression.Expression)
                                        If CompareUniqueNames(unm_3, CType(expr2, WithMemberExpression).NameExpression.Expression, strMember2, pojednostavljeneuniquename) Then
                                            If Not withnode_2.Contains(unm_3.Trim) Then withnode_2.Add(unm_3.Trim)
                                        End If
                                    ElseIf expr2.GetType Is GetType(WithSetExpression) Then
                                        strMember2 = PrepareNameWithoutBRackets(CType(expr2, WithSetExpression).NameExpression.Expression)
                                        pojednostavljeneuniquename = PrepareJustNameWithoutBRackets(CType(expr2, WithSetExpression).NameExpression.Expression)
                                        If CompareUniqueNames(unm_3, CType(expr2, WithSetExpression).NameExpression.Expression, strMember2, pojednostavljeneuniquename) Then
                                            If Not withnode_2.Contains(unm_3.Trim) Then withnode_2.Add(unm_3.Trim)
                                        End If
                                    End If
                                Next
                            Next
                            ' Only the first WITH member that matches the target is processed; any
                            ' later declaration with a matching name is not examined.
                            Exit For
                        End If
                    ElseIf expr.GetType Is GetType(WithSetExpression) Then
                        ' A WITH set is matched by a plain trimmed, case-insensitive comparison
                        ' instead of CompareUniqueNames, and no dependencies are collected for it,
                        ' so withnode_2 stays empty and the result is "".
                        If CType(expr, WithSetExpression).NameExpression.Expression.Trim.ToUpper = uniquenametomatch.Trim.ToUpper Then
                            IsWith = True
                            index = DirectCast(CType(expr, WithSetExpression), Expression).Start
                            Exit For
                        End If
                    End If
                Next

                ' Only definitions newly added to withMemberCollection go into resstring, each one
                ' followed by "| ".
                Dim resstring As String = ""
                ' Output order follows withnode_2, so second-level names come before first-level
                ' names that were not already among them. E.g. with WITH MEMBER X AS 'Y+1', MEMBER
                ' Y AS 'Z*2', MEMBER Z AS '3' and mm = X, if MemberExpression_prosireni collects Y
                ' from X and Z from Y, then CompareNames_3 is [Y], CompareNames_2 ends as [Z, Y],
                ' and the result lists Z's definition and then Y's.
                For Each ms As String In withnode_2
                    For Each expr3 As Expression In CType(MDX_Document.WithExpression, ExpressionWithArguments).Arguments
                        If expr3.GetType Is GetType(WithMemberExpression) Then
                            strMember2 = PrepareNameWithoutBRackets(CType(expr3, WithMemberExpression).NameExpression.Expression)
                            pojednostavljeneuniquename = PrepareJustNameWithoutBRackets(CType(expr3, WithMemberExpression).NameExpression.Expression)
                            If CompareUniqueNames(ms, CType(expr3, WithMemberExpression).NameExpression.Expression, strMember2, pojednostavljeneuniquename) Then
                                ' withMemberCollection outlives this call, so a definition found
                                ' by an earlier call is neither added again nor written into
                                ' resstring.
                                If Not Me.withMemberCollection.Contains(CType(CType(expr3, WithMemberExpression), ExpressionWithArguments).Expression.Trim) Then
                                    Me.withMemberCollection.Add(CType(CType(expr3, WithMemberExpression), ExpressionWithArguments).Expression.Trim)
                                    resstring = resstring + CType(CType(expr3, WithMemberExpression), ExpressionWithArguments).Expression.Trim + "| "
                                End If
                                ' cWithMembers is local, so unlike resstring it also holds
                                ' definitions already present in withMemberCollection, and each of
                                ' those is passed on below as well.
                                If Not cWithMembers.Contains(CType(CType(expr3, WithMemberExpression), ExpressionWithArguments).Expression.Trim) Then
                                    cWithMembers.Add(CType(CType(expr3, WithMemberExpression), ExpressionWithArguments).Expression.Trim)
                                End If
                            End If
                        ElseIf expr3.GetType Is GetType(WithSetExpression) Then
                            strMember2 = PrepareNameWithoutBRackets(CType(expr3, WithSetExpression).NameExpression.Expression)
                            pojednostavljeneuniquename = PrepareJustNameWithoutBRackets(CType(expr3, WithSetExpression).NameExpression.Expression)
                            If CompareUniqueNames(ms, CType(expr3, WithSetExpression).NameExpression.Expression, strMember2, pojednostavljeneuniquename) Then
                                If Not Me.withMemberCollection.Contains(CType(CType(expr3, WithSetExpression), ExpressionWithArguments).Expression.Trim) Then
                                    Me.withMemberCollection.Add(CType(CType(expr3, WithSetExpression), ExpressionWithArguments).Expression.Trim)
                                    resstring = resstring + CType(CType(expr3, WithSetExpression), ExpressionWithArguments).Expression.Trim + "| "
                                End If
                                If Not cWithMembers.Contains(CType(CType(expr3, WithSetExpression), ExpressionWithArguments).Expression.Trim) Then
                                    cWithMembers.Add(CType(CType(expr3, WithSetExpression), ExpressionWithArguments).Expression.Trim)
                                End If
                            End If
                        End If
                    Next
                Next

                ' Each collected definition text goes to ExtractWithMemberExpression_Expression
                ' only after the whole search has finished.
                If cWithMembers.Count <> 0 Then
                    For Each withm As String In cWithMembers
                        ExtractWithMemberExpression_Expression(withm)
                    Next
                End If

                ' Cuts the final "| " only when resstring has more than two characters, so an
                ' empty string is left as it is.
                If resstring.Length > 2 Then resstring = resstring.Substring(0, resstring.Length - 2)
                ' Each remaining "| " becomes vbCrLf followed by a space; e.g. "A| B| " is first
                ' cut to "A| B" and then becomes "A" & vbCrLf & " B", so every line after the
                ' first starts with a space.
                resstring = resstring.Replace("|", vbCrLf)
                ' mm is overwritten only at the end of the Try. Any exception is swallowed, and
                ' the input name is then returned unchanged, even if withMemberCollection has
                ' already been partly filled.
                mm = resstring
            Catch ex As Exception
            End Try

            ' The caller receives either the joined definitions, "" when none are new, or the
            ' original name after an exception.
            Return mm
        End Function


    End Class

End Namespace
