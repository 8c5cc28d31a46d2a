' Finds the calculated members that a given measure's WITH MEMBER definition reaches through
' another calculated member, and stores their MDX definitions on that measure. The current query
' is rebuilt from QueryTableResult's clauses and parsed into an expression tree. MemberExpression
' pulls names out of the formula and set arguments. Names are then checked against the WITH
' clause's members by trimmed, upper-cased comparison. Two helpers sit alongside: a name
' comparison that also tries bracket-stripped forms, and a pipe-joined view of
' withMemberCollection.
Imports GarroTix.Controls.MSOlap80.InteropAdomd.QueryContext
Imports GarroTix.CP3.Expressions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Data.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.Context
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Parser
Imports GarroTix.Strings
Namespace Controls.MSOlap80.InteropAdomd
Partial Public Class CubePlayerTableSource
    Inherits GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerBaseSource
    Implements GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.IQueryGridSyle

    ''' <summary>
    ''' Names are resolved in two rounds. The first round takes the names gathered from the
    ''' measure's own definition. The second takes the names gathered from the WITH members among
    ''' those, minus the measure itself, and keeps only the ones that are WITH members. Example: A's
    ''' formula names B, and B's names C and A, with B and C both WITH members. The first round
    ''' gives {B}, the second gives {C, A}, and removing A leaves {C}. Only C's definition is
    ''' stored, and B's is not.
    ''' </summary>
    Private Function ExtractMeasureRelatedServerMeasures(ByVal mm As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure) As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure
        ' No space is inserted between the select clause and the FROM clause text, so those
        ' strings must carry their own spacing for the parse to succeed.
        Dim Q As String = "WITH " + QueryTableResult.WithClause + " SELECT " + QueryTableResult.SelectClause() + QueryTableResult.FromClause
        Dim q1 As GarroTix.CP3.Expressions.MDXDocumentExpression = New GarroTix.CP3.Expressions.MDXDocumentExpression
        Dim coll_args_as_string As New CPStrings
        Dim coll_args_as_name As New CPStrings
        Dim coll_args_as_string_relatedcurrentmembers As New CPStrings
        q1.Load(Q)
        Dim start_index_of_current_member_measure As Integer = -1
        Dim exists As Boolean = False
        Dim uname As String = mm.UniqueName
        ' Only the first WITH entry whose name matches the measure is processed, because both
        ' match branches exit the loop.
        For Each xarg As GarroTix.CP3.Expressions.Expression In DirectCast(q1.WithExpression, GarroTix.CP3.Expressions.ExpressionWithArguments).Arguments

            If xarg.GetType Is GetType(GarroTix.CP3.Expressions.WithMemberExpression) Then
                If DirectCast(xarg, WithMemberExpression).NameExpression.Expression.Trim.ToUpper = uname.Trim.ToUpper Then
                    exists = True
                    start_index_of_current_member_measure = DirectCast(xarg, WithMemberExpression).Start

                    For Each innerqf As GarroTix.CP3.Expressions.Expression In CType(xarg, GarroTix.CP3.Expressions.ExpressionWithArguments).Arguments
                        If innerqf.GetType Is GetType(GarroTix.CP3.Expressions.QuotedFunctionExpression) Then

                        End If
                    Next

                    Dim inner_argcontext As Integer = 0

                    ' The matched member's quoted formulas and set arguments are both fed to
                    ' MemberExpression, which adds names into coll_args_as_string.
                    For Each iwe As GarroTix.CP3.Expressions.Expression In CType(xarg, GarroTix.CP3.Expressions.ExpressionWithArguments).Arguments
                        Dim property_as_string As String = ""
                        If iwe.GetType Is GetType(GarroTix.CP3.Expressions.QuotedFunctionExpression) Then
                            MemberExpression(iwe, coll_args_as_string)
                        ElseIf iwe.GetType Is GetType(GarroTix.CP3.Expressions.WithSetExpression) Then
                            MemberExpression(iwe, coll_args_as_string)
                        End If
                    Next
                    Dim coll_member_design_as_string As New CPStrings
                    ' This keeps only the gathered names that are defined as WITH members, each
                    ' added once in trimmed form.
                    For Each crr As String In coll_args_as_string
                        For Each xarg1 As GarroTix.CP3.Expressions.Expression In DirectCast(q1.WithExpression, GarroTix.CP3.Expressions.ExpressionWithArguments).Arguments
                            If xarg1.GetType Is GetType(GarroTix.CP3.Expressions.WithMemberExpression) Then
                                If DirectCast(xarg1, WithMemberExpression).NameExpression.Expression.Trim.ToUpper = crr.Trim.ToUpper Then
                                    If Not coll_member_design_as_string.Contains(crr.Trim) Then
                                        coll_member_design_as_string.Add(crr.Trim)
                                    End If
                                End If
                            End If
                        Next
                    Next

                    ' The second round gathers names from the definitions of the first-round
                    ' members into coll_args_as_name.
                    For Each crr1 As String In coll_member_design_as_string
                        For Each xarg1 As GarroTix.CP3.Expressions.Expression In DirectCast(q1.WithExpression, GarroTix.CP3.Expressions.ExpressionWithArguments).Arguments
                            If xarg1.GetType Is GetType(GarroTix.CP3.Expressions.WithMemberExpression) Then
                                If DirectCast(xarg1, WithMemberExpression).NameExpression.Expression.Trim.ToUpper = crr1.Trim.ToUpper Then
                                    For Each iwe As GarroTix.CP3.Expressions.Expression In CType(xarg1, GarroTix.CP3.Expressions.ExpressionWithArguments).Arguments
                                        Dim property_as_string As String = ""
                                        If iwe.GetType Is GetType(GarroTix.CP3.Expressions.QuotedFunctionExpression) Then
                                            MemberExpression(iwe, coll_args_as_name)
                                        ElseIf iwe.GetType Is GetType(GarroTix.CP3.Expressions.WithSetExpression) Then
                                            MemberExpression(iwe, coll_args_as_name)
                                        End If
                                    Next
                                End If
                            End If
                        Next
                    Next
                    ' The loop walks backwards so that RemoveAt does not shift entries that have
                    ' not been checked yet. Every entry equal to the measure's own name is
                    ' dropped, so a member that refers back to the measure does not bring the
                    ' measure in again.
                    For ix As Integer = coll_args_as_name.Count - 1 To 0 Step -1
                        If mm.UniqueName.Trim.ToUpper = coll_args_as_name(ix).Trim.ToUpper Then
                            coll_args_as_name.RemoveAt(ix)
                        End If
                    Next

                    For Each ww As String In coll_args_as_name
                        For Each xarg1 As GarroTix.CP3.Expressions.Expression In DirectCast(q1.WithExpression, GarroTix.CP3.Expressions.ExpressionWithArguments).Arguments
                            If xarg1.GetType Is GetType(GarroTix.CP3.Expressions.WithMemberExpression) Then
                                If DirectCast(xarg1, WithMemberExpression).NameExpression.Expression.Trim.ToUpper = ww.Trim.ToUpper Then
                                    If Not coll_args_as_string_relatedcurrentmembers.Contains(ww.Trim) Then
                                        coll_args_as_string_relatedcurrentmembers.Add(ww.Trim)
                                    End If
                                End If
                            End If
                        Next
                    Next
                    Exit For
                End If
            ElseIf xarg.GetType Is GetType(GarroTix.CP3.Expressions.WithSetExpression) Then
                If DirectCast(xarg, WithSetExpression).NameExpression.Expression.Trim.ToUpper = uname.Trim.ToUpper Then
                    exists = True
                    start_index_of_current_member_measure = DirectCast(xarg, WithSetExpression).Start
                    Exit For
                End If

            End If
        Next
        Dim collwithset_relatedstring As String = ""
        ' Each related name pulls the full expression text of its matching WITH member, followed
        ' by a "| " separator.
        For Each www As String In coll_args_as_string_relatedcurrentmembers
            For Each xarg1 As GarroTix.CP3.Expressions.Expression In DirectCast(q1.WithExpression, GarroTix.CP3.Expressions.ExpressionWithArguments).Arguments
                If xarg1.GetType Is GetType(GarroTix.CP3.Expressions.WithMemberExpression) Then
                    If DirectCast(xarg1, WithMemberExpression).NameExpression.Expression.Trim.ToUpper = www.Trim.ToUpper Then
                        collwithset_relatedstring += DirectCast(xarg1, ExpressionWithArguments).Expression.Trim + "| "
                    End If
                End If
            Next
        Next
        ' This removes the trailing "| " from the last entry. An empty result has length 0 and is
        ' left unchanged.
        If collwithset_relatedstring.Length > 2 Then
            collwithset_relatedstring = collwithset_relatedstring.Substring(0, collwithset_relatedstring.Length - 2)
        End If

        ' Each "|" becomes a CR LF pair, but the space after it stays. For example, "X| Y" becomes
        ' "X", then a line break, then " Y".
        collwithset_relatedstring = collwithset_relatedstring.Replace("|", Chr(13) + Chr(10))
        ' The passed-in measure object is changed in place and returned. It is marked as a tuple
        ' even when no related definitions were found.
        mm.TupleWithMemberExpressionMDX = collwithset_relatedstring
        mm.IsItTuple = True
        Return mm
    End Function
    ''' <summary>
    ''' Returns True when any of three forms of NameToCompare matches any of the three targets,
    ''' ignoring case and surrounding whitespace. The three forms are the name as given, the result
    ''' of PrepareNameWithoutBRackets, and the result of PrepareJustNameWithoutBRackets. That makes
    ''' nine comparisons in total.
    ''' </summary>
    Private Function CompareUniqueNames(ByVal NameToCompare As String, ByVal nametofind As String, ByVal alternativeName As String, ByVal alternativeJustName As String) As Boolean
        Dim NameToCompareWithoutBracet As String = PrepareNameWithoutBRackets(NameToCompare)
        Dim NameToCompareJustWithoutBracet As String = PrepareJustNameWithoutBRackets(NameToCompare)
        ' Or, unlike OrElse, evaluates every comparison, so Trim runs on all four arguments. A
        ' Nothing argument raises NullReferenceException even when an earlier pair already
        ' matched.
        If NameToCompare.Trim.ToUpper = nametofind.Trim.ToUpper Or NameToCompare.Trim.ToUpper = alternativeName.Trim.ToUpper Or _
           NameToCompare.Trim.ToUpper = alternativeJustName.Trim.ToUpper Or NameToCompareWithoutBracet.Trim.ToUpper = nametofind.Trim.ToUpper Or _
           NameToCompareWithoutBracet.Trim.ToUpper = alternativeName.Trim.ToUpper Or NameToCompareWithoutBracet.Trim.ToUpper = alternativeJustName.Trim.ToUpper Or _
        NameToCompareJustWithoutBracet.Trim.ToUpper = nametofind.Trim.ToUpper Or NameToCompareJustWithoutBracet.Trim.ToUpper = alternativeName.Trim.ToUpper Or _
        NameToCompareJustWithoutBracet.Trim.ToUpper = alternativeJustName.Trim.ToUpper Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Joins withMemberCollection into one pipe-separated string. It returns an empty string when
    ''' the collection is Nothing or empty.
    ''' </summary>
    Private ReadOnly Property WITH_RELATED_STRING() As String
        Get
            Dim add_string As String = ""
            If Not withMemberCollection Is Nothing AndAlso withMemberCollection.Count > 0 Then
                For Each s As String In withMemberCollection
                    add_string += s + "|"
                Next
                ' This drops the last pipe, so {"a", "b"} gives "a|b". A collection holding only
                ' an empty string yields "|", because its length is not greater than 1.
                If add_string.Length > 1 Then
                    add_string = add_string.Substring(0, add_string.Length - 1)
                End If
            End If
            Return add_string
        End Get
    End Property
End Class
End Namespace
