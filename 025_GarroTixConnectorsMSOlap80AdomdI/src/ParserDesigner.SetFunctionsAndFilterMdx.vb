' Builds MDX text for set functions, a WITH block, Distinct and NON EMPTY, with "|" marking block
' boundaries inside the strings. GetSetFunctionsMDX appends the trailing arguments and closing
' bracket for each non-local entry of ParserFunctions, in list order, onto a string the caller
' supplies. The other four methods assemble their command text and pass it through
' OptimizeMdxCommand before returning it. GetSetFunctionsMDX never calls OptimizeMdxCommand, so
' its result still carries the "|" markers.
Option Explicit On
Option Strict On
Imports System.Linq
Imports System.Globalization
Imports Microsoft.VisualBasic

Partial Public Class ParserDesigner

#Region "Public: Parser Methods"

#Region "Single Set at a time functions"
    ''' <summary>
    ''' Treats mdxstring as an already opened function call and appends only what follows the set
    ''' expression: a separator, arguments read from the first or second parameter, then "|)|". When
    ''' ParserFunctions is empty, mdxstring comes back unchanged.
    ''' </summary>
    Public Function GetSetFunctionsMDX(mdxstring As String) As String
        Dim CountFunctions As Integer
        Dim retval As String = ""
        CountFunctions = 0
        'make the mdxstring our central string var as we keep parsing..
        retval = mdxstring
        If Me.ParserFunctions.Count > 0 Then
            For CountFunctions = 0 To Me.ParserFunctions.Count - 1
                ' Local functions get nothing appended, not even the closing "|)|".
                If Me.ParserFunctions(CountFunctions).FunctionIsLocal = False Then
                    Select Case Me.ParserFunctions(CountFunctions).FunctionName
                        ' Only FunctionParameters(0) is read, and its numeric value or expression
                        ' comes before its tuple expression. For example, numeric 10 with tuple T
                        ' gives ",10, T" before the closing.
                        Case "TopCount", "TopPercent", "TopSum", "BottomCount", "BottomPercent", "BottomSum"
                            'allthe same syntax...
                            ' [Set Function](tupleexpression, numeric, tupleexpression) or
                            ' [Set Function](memberexpression | numeric literal, tupleexpression)
                            'numeric literal (first param)
                            'tupleexpression
                            If Me.ParserFunctions(CountFunctions).FunctionParameters IsNot Nothing Then
                                If Me.ParserFunctions(CountFunctions).FunctionParameters.Count > 0 Then
                                    retval = retval & ","
                                    'the numeric parameter
                                    'test whether it is an expression..
                                    If Me.ParserFunctions(CountFunctions).FunctionParameters(0).ParameterValueExpression = "" Then
                                        Dim strStringNumeric As String = ""
                                        ' CStr formats with the current culture, so under a
                                        ' comma-decimal culture 2.5 becomes "2,5". The Replace on
                                        ' the next line turns that into "2.5", because a comma
                                        ' there would be read as an argument separator.
                                        strStringNumeric = CStr(Me.ParserFunctions(CountFunctions).FunctionParameters(0).ParameterValueNumeric)
                                        strStringNumeric = Replace(strStringNumeric, ",", ".")
                                        retval = retval & strStringNumeric
                                    Else
                                        retval = retval & Me.ParserFunctions(CountFunctions).FunctionParameters(0).ParameterValueExpression
                                    End If


                                    ' The tuple follows the numeric part here, after a comma and a
                                    ' space.
                                    retval = retval & ", "
                                    'the tuple
                                    retval = retval & Me.ParserFunctions(CountFunctions).FunctionParameters(0).ParameterTupleExpression
                                End If
                            End If

                        Case "NonEmpty"
                            ' NonEmpty(set_expression1[, measure_expression])
                            'measures could be only on member...
                            If Me.ParserFunctions(CountFunctions).FunctionParameters IsNot Nothing Then
                                If Me.ParserFunctions(CountFunctions).FunctionParameters.Count > 0 Then
                                    'insert a comma
                                    retval = retval & ","
                                    ' NonEmpty takes its measure text from a separate property,
                                    ' ParameterTupleExpression_NonEmpty, not from
                                    ' ParameterTupleExpression.
                                    retval = retval & Me.ParserFunctions(CountFunctions).FunctionParameters(0).ParameterTupleExpression_NonEmpty
                                End If
                            End If

                        ' A non-empty ParameterValueExpression takes priority over
                        ' ParameterValueNumeric. The numeric value is concatenated as it is, with
                        ' no separator replacement.
                        Case "Head", "Tail"
                            'Head[(tuple_expression, [, numeric_expression])] 
                            'Tail[(tuple_expression, [, numeric_expression])] 
                            'these 2 function syntax is the same
                            If Me.ParserFunctions(CountFunctions).FunctionParameters IsNot Nothing Then
                                If Me.ParserFunctions(CountFunctions).FunctionParameters.Count > 0 Then
                                    retval = retval & ","
                                    '<tuple_expression>
                                    'numeric_Expression
                                    If Me.ParserFunctions(CountFunctions).FunctionParameters(0).ParameterValueExpression = "" Then
                                        'numeric expression
                                        retval = retval & Me.ParserFunctions(CountFunctions).FunctionParameters(0).ParameterValueNumeric
                                    Else
                                        retval = retval & Me.ParserFunctions(CountFunctions).FunctionParameters(0).ParameterValueExpression
                                    End If
                                End If
                            End If

                        Case "Hierarchize"
                            'Hierarchize(set_expression [, POST | PRE | DESC])
                            'only include the post|desc
                            If Me.ParserFunctions(CountFunctions).FunctionParameters IsNot Nothing Then
                                If Me.ParserFunctions(CountFunctions).FunctionParameters.Count > 0 Then
                                    'count can be one or two,..
                                    Select Case Me.ParserFunctions(CountFunctions).FunctionParameters.Count

                                        ' Only "DESC" adds anything, and it is written as POST.
                                        ' Any other value, or a parameter count above two, appends
                                        ' nothing, so the call closes with the set alone.
                                        Case 1
                                            'there is an order specified
                                            If Me.ParserFunctions(CountFunctions).FunctionParameters(0).ParameterValueExpression = "DESC" Then
                                                retval = retval & "|, POST"

                                            End If
                                        ' With two parameters the order keyword is read from the
                                        ' second parameter, and the first is ignored.
                                        Case 2
                                            If Me.ParserFunctions(CountFunctions).FunctionParameters(1).ParameterValueExpression = "DESC" Then
                                                retval = retval & "|, POST"
                                            End If

                                    End Select
                                End If
                            End If

                        Case "Order"
                            'Order(set_expression, {<scalar_exp | tuple_expression>}[, ASC | DESC | BASC | BDESC])
                            If Me.ParserFunctions(CountFunctions).FunctionParameters IsNot Nothing Then
                                If Me.ParserFunctions(CountFunctions).FunctionParameters.Count > 0 Then
                                    ' Order writes the sort expression from the first parameter,
                                    ' then adds a direction depending on how many parameters there
                                    ' are.
                                    retval = retval & ", "
                                    'this is first param of a lot
                                    'this is a tupleexpression
                                    retval = retval & Me.ParserFunctions(CountFunctions).FunctionParameters(0).ParameterTupleExpression

                                    Select Case Me.ParserFunctions(CountFunctions).FunctionParameters.Count
                                        ' With a single parameter, BDESC is appended by default.
                                        ' For example, tuple T gives ", T|, BDESC".
                                        Case 1
                                            'there is an order specified
                                            retval = retval & "|, BDESC"
                                        ' With two parameters, the second parameter's expression
                                        ' is copied as the direction without checking it. With
                                        ' three or more, no direction is added.
                                        Case 2
                                            retval = retval & "|, " & Me.ParserFunctions(CountFunctions).FunctionParameters(1).ParameterValueExpression
                                    End Select


                                End If
                            End If

                        Case "Filter", "Remove"
                            'Remove(Delete set_expression, search_condition)
                            'Filter(set_expression, search_condition)
                            ' always just one parameter...
                            If Me.ParserFunctions(CountFunctions).FunctionParameters IsNot Nothing Then
                                If Me.ParserFunctions(CountFunctions).FunctionParameters.Count > 0 Then
                                    ' Only the first parameter forms the condition, and any
                                    ' further parameters are not read.
                                    retval = retval & ", "
                                    'tupleexpression
                                    If Me.ParserFunctions(CountFunctions).FunctionParameters(0).ParameterOperator = ParserParameterOperator.OperatorNot Or Me.ParserFunctions(CountFunctions).FunctionParameters(0).ParameterOperator = ParserParameterOperator.OperatorNotIsEmpty Or Me.ParserFunctions(CountFunctions).FunctionParameters(0).ParameterOperator = ParserParameterOperator.OperatorNotNull Then
                                        'condition is member doesnt equal -- assume all properties are same as the first
                                        'we dont use [ ]
                                        retval = retval & Me.ParserFunctions(CountFunctions).FunctionParameters(0).ParameterMembersExpression & ControlChars.CrLf
                                        retval = retval & "|"
                                    Else
                                        retval = retval & Me.ParserFunctions(CountFunctions).FunctionParameters(0).ParameterTupleExpression
                                    End If
                                    'operator... <comparison_op>
                                    Select Case Me.ParserFunctions(CountFunctions).FunctionParameters(0).ParameterOperator
                                        ' Not, NotIsEmpty and NotNull have no case in this Select,
                                        ' so nothing is appended for them. OperatorNone writes the
                                        ' literal word "none".
                                        Case ParserParameterOperator.OperatorDifferent
                                            retval = retval & " <> "
                                        Case ParserParameterOperator.OperatorEqual
                                            retval = retval & " = "
                                        Case ParserParameterOperator.OperatorLess
                                            retval = retval & " < "
                                        Case ParserParameterOperator.OperatorLessOrEqual
                                            retval = retval & " <= "
                                        Case ParserParameterOperator.OperatorMore
                                            retval = retval & " > "
                                        Case ParserParameterOperator.OperatorMoreOrEqual
                                            retval = retval & " >= "
                                        Case ParserParameterOperator.OperatorNone
                                            retval = retval & " none "
                                    End Select
                                    'numeric expression
                                    If Me.ParserFunctions(CountFunctions).FunctionParameters(0).ParameterOperator <> ParserParameterOperator.OperatorNot AndAlso Me.ParserFunctions(CountFunctions).FunctionParameters(0).ParameterOperator <> ParserParameterOperator.OperatorNotIsEmpty AndAlso Me.ParserFunctions(CountFunctions).FunctionParameters(0).ParameterOperator <> ParserParameterOperator.OperatorNotNull Then
                                        'test whether it is an expression..
                                        If Me.ParserFunctions(CountFunctions).FunctionParameters(0).ParameterValueExpression = "" Then
                                            Dim strStringNumeric As String = ""

                                            Dim doubleValue As Double = Me.ParserFunctions(CountFunctions).FunctionParameters(0).ParameterValueNumeric

                                            ' The "R" format with invariant culture gives a
                                            ' round-trip string with a dot decimal, whatever the
                                            ' current culture. For example, 0.1 becomes "0.1" and
                                            ' 1234.5 becomes "1234.5", with no group separators.
                                            strStringNumeric = doubleValue.ToString("R", System.Globalization.CultureInfo.InvariantCulture.NumberFormat)
                                            retval = retval & strStringNumeric


                                        Else
                                            ' A non-empty ParameterValueExpression is written as
                                            ' given, in place of the numeric value.
                                            retval = retval & Me.ParserFunctions(CountFunctions).FunctionParameters(0).ParameterValueExpression
                                        End If
                                    End If
                                    'we only use one condition for now...

                                End If
                            End If


                        ' This Return leaves the loop at once. The current function gets no "|)|",
                        ' and any functions after it in ParserFunctions are not processed.
                        Case "Generate", "SubTotals", "Contribution"
                            ' currently we dont use these functions.
                            ' exit function..
                            Return retval
                    End Select
                    ' Every non-local function that reaches this line is closed, including names
                    ' that match no case above. Those names get only "|)|" with no arguments.
                    retval = retval & "|)|"
                End If
            Next
        End If

        Return retval
    End Function
#End Region

    ''' <summary>
    ''' The WITH block is written only when MyParserFilterMembers has entries. The parameter is
    ''' passed ByRef but is only read.
    ''' </summary>
    Public Overridable Function GetMdxCommand(MyMdxCommand As String, ByRef MyParserFilterMembers As ParserFilterMembers) As String
        Dim I As Integer
        Dim retval As String = String.Empty

        If MyParserFilterMembers IsNot Nothing Then
            If MyParserFilterMembers.Count > 0 Then
                ' For example, members A and B with command C give "WITH |A |B ||C|" before
                ' optimizing. The extra "|" closes the WITH block ahead of the command.
                retval &= "WITH |"
                For I = 0 To MyParserFilterMembers.Count - 1
                    retval &= MyParserFilterMembers.Item(I).FilterMemberExpression & " |"
                Next
                retval &= "|"
            End If
        End If

        retval &= MyMdxCommand & "|"
        ' must remove the block delimter before optimizing the mdx command
        retval = OptimizeMdxCommand(retval)

        Return retval
    End Function

    ''' <summary>
    ''' Builds the same member list as GetMdxCommand but without the WITH keyword and without a
    ''' command. The caller has to add both.
    ''' </summary>
    Public Function GetFilterWithCommand(ByRef MyParserFilterMembers As ParserFilterMembers) As String
        Dim I As Integer
        Dim retval As String = String.Empty

        ' When there are no members, OptimizeMdxCommand still runs, on an empty string.
        If MyParserFilterMembers IsNot Nothing Then
            If MyParserFilterMembers.Count > 0 Then
                For I = 0 To MyParserFilterMembers.Count - 1
                    retval &= MyParserFilterMembers.Item(I).FilterMemberExpression & " |"
                Next
                retval &= "|"
            End If
        End If

        ' must remove the block delimter before optimizing the mdx command
        retval = OptimizeMdxCommand(retval)

        Return retval
    End Function

    ''' <summary>Get The Distinct MDX command code
    ''' </summary>
    Public Overridable Function GetDistinctMembersMdxCommand(MyMdxCommand As String) As String
        Dim retval As String = ""

        ' For example, command X becomes "Distinct|(|X||)|" before optimizing, with a "|" around
        ' each bracket and after the command.
        retval = "Distinct|(|"
        retval &= "" & MyMdxCommand & "|"
        'close the mdx command syntax 
        retval &= "|)|"

        ' must remove the block delimter before optimizing the mdx command
        retval = OptimizeMdxCommand(retval)

        Return retval
    End Function

    Public Overridable Function GetNonEmptyMdxCommand(MyMdxCommand As String) As String
        Dim retval As String = ""

        ' The command is prefixed with "NON EMPTY|", and no trailing "|" marker is added after it,
        ' unlike the other builders.
        retval = "NON EMPTY|" & MyMdxCommand

        ' must remove the block delimter before optimizing the mdx command
        retval = OptimizeMdxCommand(retval)

        Return retval
    End Function

#End Region

End Class
