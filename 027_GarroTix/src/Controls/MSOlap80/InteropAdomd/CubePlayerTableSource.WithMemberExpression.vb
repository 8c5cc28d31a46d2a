Imports GarroTix.CP3.Expressions

Namespace Controls.MSOlap80.InteropAdomd

    Partial Public Class CubePlayerTableSource

        ''' <summary>
        ''' True while the related definitions of a member are gathered, whose own lookups must not
        ''' gather theirs again.
        ''' </summary>
        Private mvarExtractingRelatedMembers As Boolean

        ''' <summary>
        ''' Loads the result's query into MDX_Document and reads the WITH MEMBER definition named
        ''' MyUniqueName, the way QueryMeasureToServerMeasure reads a measure's: its formula goes
        ''' to extracted_WITH_STRING and extracted_WITH_MEMBER_STRING, its FORMAT_STRING (without
        ''' quotes) and SOLVE_ORDER to their fields, and the definitions it depends on
        ''' (ExtractWithMemberrelatedmembers) to extracted_WITH_RELATED_STRING. Returns the
        ''' formula, or "" when the query defines no such member.
        ''' </summary>
        Private Function ExtractWithMemberExpression_Expression(ByVal MyUniqueName As String) As String
            extracted_WITH_STRING = ""
            extracted_WITH_MEMBER_STRING = ""
            extracted_FORMAT_STRING = ""
            extracted_SOLVE_ORDER = ""
            extracted_WITH_RELATED_STRING = ""
            If QueryTableResult Is Nothing OrElse String.IsNullOrEmpty(QueryTableResult.WithClause) Then Return ""

            Try
                MDX_Document.Load("WITH " & QueryTableResult.WithClause & " SELECT " & QueryTableResult.SelectClause & QueryTableResult.FromClause)
                For Each expr As Expression In CType(MDX_Document.WithExpression, ExpressionWithArguments).Arguments
                    If Not expr.GetType Is GetType(WithMemberExpression) Then Continue For
                    Dim MyWithMember As WithMemberExpression = CType(expr, WithMemberExpression)
                    If Not CompareUniqueNames(MyWithMember.NameExpression.Expression, MyUniqueName, PrepareNameWithoutBRackets(MyUniqueName), PrepareJustNameWithoutBRackets(MyUniqueName)) Then Continue For

                    For Each MyArgument As Expression In MyWithMember.Arguments
                        If MyArgument.GetType Is GetType(QuotedFunctionExpression) Then
                            extracted_WITH_MEMBER_STRING = MyArgument.Expression
                            extracted_WITH_STRING = MyArgument.Expression
                        End If
                    Next
                    For Each MyProperty As Expression In MyWithMember.MemberPropertiesExpression.Arguments
                        If Not MyProperty.GetType Is GetType(VirtualFunctionExpression) Then Continue For
                        Dim MyFunction As VirtualFunctionExpression = CType(MyProperty, VirtualFunctionExpression)
                        Select Case MyFunction.FunctionArguments(0).Expression.Trim.ToUpper
                            Case "FORMAT_STRING"
                                extracted_FORMAT_STRING = MyFunction.Arguments(4).Expression.Trim.Trim("'"c)
                            Case "SOLVE_ORDER"
                                extracted_SOLVE_ORDER = MyFunction.Arguments(4).Expression.Trim
                        End Select
                    Next
                    Exit For
                Next
            Catch ex As Exception
                Return extracted_WITH_MEMBER_STRING
            End Try

            If Not mvarExtractingRelatedMembers AndAlso extracted_WITH_MEMBER_STRING <> "" Then
                Dim MyFormula As String = extracted_WITH_MEMBER_STRING
                Dim MyFormatString As String = extracted_FORMAT_STRING
                Dim MySolveOrder As String = extracted_SOLVE_ORDER
                mvarExtractingRelatedMembers = True
                Try
                    Dim MyRelated As String = ExtractWithMemberrelatedmembers(MyUniqueName)
                    ' The related lookups overwrite the fields; this member's values come back.
                    extracted_WITH_MEMBER_STRING = MyFormula
                    extracted_WITH_STRING = MyFormula
                    extracted_FORMAT_STRING = MyFormatString
                    extracted_SOLVE_ORDER = MySolveOrder
                    If MyRelated <> MyUniqueName Then extracted_WITH_RELATED_STRING = MyRelated
                Finally
                    mvarExtractingRelatedMembers = False
                End Try
            End If
            Return extracted_WITH_MEMBER_STRING
        End Function

    End Class

End Namespace
