' Turns a parsed set function, held in a CPInnerFunction and read almost entirely through
' FunctionParameters(0), into text for the member's MDX. GetFunctionMdx wraps an already built
' inner set in the function call and emits pipe-delimited tokens such as Generate|(| and |)|, so
' its result is not plain MDX until whatever consumes it handles the pipes. GetFunctionTemplate
' produces only the argument part, turning Filter, Isolate and DDLevel parameters into a condition
' built from captions or into a bare level name. Both delegate comparison symbols to
' GetParameterOperator, and three read-only properties format the class's tuple string collections
' as indented multi-line text.
Imports Microsoft.AnalysisServices.AdomdClient
Imports GarroTix.Utility
Imports ZenlaTo.AdomdConstants
Partial Public Class CPMember
    Inherits CPFunctionMember
    Implements ILocalization

#Region " Calculate member and Custom rollup"

    ''' <summary>
    ''' Builds the call in two stages: first the function name and the braced inner set, then the
    ''' parameter suffix for the known function names, then the closing |)| token. Item and the
    ''' negated Filter or Isolate forms return early with their own endings.
    ''' </summary>
    Private Function GetFunctionMdx(ByRef MyCPInnerFunction As CPInnerFunction, ByVal MyInnerMdx As String) As String
        Dim MyValueExpression As String = ""
        Dim MyCPFunctionTemplate As String = ""

        ' This first choice compares upper-cased names, so DDLevel, Item and Isolate are
        ' recognised in any casing. The Select Case further down compares exact names, so the
        ' parameter suffix is only added when the casing matches exactly.
        If MyCPInnerFunction.FunctionName.ToUpper = "DDLevel".ToUpper Then
            If Not MyCPInnerFunction.FunctionParameters(0) Is Nothing AndAlso MyCPInnerFunction.FunctionParameters.Count > 0 Then
                ' -8888 and -888 are sentinel values in ParameterValueNumeric that pick the
                ' drill-down shape; any other value falls back to the same Generate call as -8888.
                If MyCPInnerFunction.FunctionParameters(0).ParameterValueNumeric = -8888 Then 'select level of next members
                    MyCPFunctionTemplate &= "Generate|(|"
                ElseIf MyCPInnerFunction.FunctionParameters(0).ParameterValueNumeric = -888 Then 'select level all children
                    MyCPFunctionTemplate &= "Hierarchize|(|"
                    ' The -888 form opens Hierarchize, an outer set and a copy of the inner set,
                    ' so the result is Hierarchize({ {inner}, Generate({inner}, members) }). The
                    ' outer brace and the Generate parenthesis are closed in the DDLevel parameter
                    ' branch below, and the final |)| closes Hierarchize.
                    MyCPFunctionTemplate = MyCPFunctionTemplate & "{" & vbCrLf & "{" & vbCrLf & MyInnerMdx & "}" & vbCrLf & ", "
                    MyCPFunctionTemplate &= "Generate|(|"
                Else
                    MyCPFunctionTemplate &= "Generate|(|"
                End If
            Else
                MyCPFunctionTemplate &= "Generate|(|"
            End If
            ' Every DDLevel mode ends its opening with the inner set braced as {|inner|}|, which
            ' becomes Generate's first argument.
            MyCPFunctionTemplate = MyCPFunctionTemplate & "{" & "|" & MyInnerMdx & "|" & "}" & "|"
        ElseIf MyCPInnerFunction.FunctionName.ToUpper = "Item".ToUpper Then
            ' Item opens no function call, so only the braced set is written here and the index is
            ' appended to it as .Item(n) in the parameter branch.
            MyCPFunctionTemplate = MyCPFunctionTemplate & "{" & "|" & MyInnerMdx & "|" & "}" & "|"
        ElseIf MyCPInnerFunction.FunctionName.ToUpper = "ISOLATE" Then
            ' Isolate is written as an MDX Filter call over the inner set; only its parameter text
            ' differs, in GetFunctionTemplate.
            MyCPFunctionTemplate &= "Filter|(|"
            MyCPFunctionTemplate = MyCPFunctionTemplate & "{" & "|" & MyInnerMdx & "|" & "}" & "|"
        Else
            ' Any other name, such as TopCount or Order, is written as given, followed by the
            ' opening token and the braced inner set.
            MyCPFunctionTemplate = MyCPFunctionTemplate & MyCPInnerFunction.FunctionName & "|(|"
            MyCPFunctionTemplate = MyCPFunctionTemplate & "{" & "|" & MyInnerMdx & "|" & "}" & "|"
        End If
        ' Exact, case-sensitive names; a name that matches no case gets no parameters and only the
        ' closing token.
        Select Case MyCPInnerFunction.FunctionName
            Case "TopCount", "TopPercent", "TopSum", "BottomCount", "BottomPercent", "BottomSum"

                If Not MyCPInnerFunction.FunctionParameters Is Nothing AndAlso MyCPInnerFunction.FunctionParameters.Count > 0 Then
                    ' Example: TopCount with value 10, no value expression and tuple
                    ' [Measures].[X] yields TopCount|(|{|inner|}|,10, [Measures].[X]|)|.
                    MyCPFunctionTemplate &= ","
                    If MyCPInnerFunction.FunctionParameters(0).ParameterValueExpression = "" Then
                        MyValueExpression = ""
                        ' The numeric value is converted to text and any comma becomes a dot, so
                        ' text such as 12,5 is written as 12.5, which MDX reads as a decimal
                        ' number.
                        MyValueExpression = CType(MyCPInnerFunction.FunctionParameters(0).ParameterValueNumeric, String)
                        MyValueExpression = Replace(MyValueExpression, ",", ".")
                        MyCPFunctionTemplate &= MyValueExpression
                    Else
                        MyCPFunctionTemplate &= MyCPInnerFunction.FunctionParameters(0).ParameterValueExpression
                    End If
                    MyCPFunctionTemplate &= ", "
                    MyCPFunctionTemplate &= MyCPInnerFunction.FunctionParameters(0).ParameterTupleExpression
                End If

            Case "NonEmpty"
                If Not MyCPInnerFunction.FunctionParameters Is Nothing AndAlso MyCPInnerFunction.FunctionParameters.Count > 0 Then
                    MyCPFunctionTemplate &= ","
                    MyCPFunctionTemplate &= MyCPInnerFunction.FunctionParameters(0).ParameterTupleExpression_NonEmpty
                End If
            Case "Head", "Tail"
                If Not MyCPInnerFunction.FunctionParameters Is Nothing AndAlso MyCPInnerFunction.FunctionParameters.Count > 0 Then
                    MyCPFunctionTemplate &= ","
                    If MyCPInnerFunction.FunctionParameters(0).ParameterValueExpression = "" Then
                        ' Head and Tail append the numeric value through implicit conversion,
                        ' without the comma-to-dot step used for TopCount, Filter and Isolate.
                        MyCPFunctionTemplate &= MyCPInnerFunction.FunctionParameters(0).ParameterValueNumeric
                    Else
                        MyCPFunctionTemplate &= MyCPInnerFunction.FunctionParameters(0).ParameterValueExpression
                    End If
                End If
            Case "Item"
                If Not MyCPInnerFunction.FunctionParameters Is Nothing AndAlso MyCPInnerFunction.FunctionParameters.Count > 0 Then
                    ' Gives {|inner|}|.Item(n)|, for example {|[Set]|}|.Item(0)|; the return skips
                    ' the final |)| because no call was opened for Item.
                    MyCPFunctionTemplate &= ".Item("
                    If MyCPInnerFunction.FunctionParameters(0).ParameterValueExpression = "" Then
                        MyCPFunctionTemplate &= MyCPInnerFunction.FunctionParameters(0).ParameterValueNumeric
                    Else
                        MyCPFunctionTemplate &= MyCPInnerFunction.FunctionParameters(0).ParameterValueExpression
                    End If
                    MyCPFunctionTemplate &= ")|"
                    Return MyCPFunctionTemplate
                End If
            Case "Order"
                If Not MyCPInnerFunction.FunctionParameters Is Nothing AndAlso MyCPInnerFunction.FunctionParameters.Count > 0 Then
                    MyCPFunctionTemplate &= ", "
                    MyCPFunctionTemplate &= MyCPInnerFunction.FunctionParameters(0).ParameterTupleExpression
                    ' Direction depends on the parameter count: one parameter gives BDESC, two
                    ' take the second parameter's ValueExpression, and three or more add no
                    ' direction.
                    Select Case MyCPInnerFunction.FunctionParameters.Count - 1
                        Case 0
                            MyCPFunctionTemplate = MyCPFunctionTemplate & ", BDESC"
                        Case 1
                            MyCPFunctionTemplate = MyCPFunctionTemplate & " ," & MyCPInnerFunction.FunctionParameters(1).ParameterValueExpression
                    End Select
                End If
            Case "Filter"
                If Not MyCPInnerFunction.FunctionParameters Is Nothing AndAlso MyCPInnerFunction.FunctionParameters.Count > 0 Then
                    MyCPFunctionTemplate &= ", "
                    ' For the three negation operators the members expression is used as the whole
                    ' condition, so the call is closed and returned at once without a tuple,
                    ' operator or value.
                    If MyCPInnerFunction.FunctionParameters(0).ParameterOperator = CPInnerFunction.CPInnerFunctionOperator.OperatorNot Or _
                        MyCPInnerFunction.FunctionParameters(0).ParameterOperator = CPInnerFunction.CPInnerFunctionOperator.OperatorNotIsEmpty Or _
                        MyCPInnerFunction.FunctionParameters(0).ParameterOperator = CPInnerFunction.CPInnerFunctionOperator.OperatorNotNull Then
                        MyCPFunctionTemplate &= MyCPInnerFunction.FunctionParameters(0).ParameterMembersExpression
                        MyCPFunctionTemplate &= "|)|"
                        Return MyCPFunctionTemplate
                    End If
                    MyCPFunctionTemplate &= MyCPInnerFunction.FunctionParameters(0).ParameterTupleExpression
                    ' Otherwise the condition is tuple, operator and value. GetParameterOperator
                    ' returns an empty string for operators it does not map, which leaves tuple
                    ' and value directly joined.
                    MyCPFunctionTemplate &= GetParameterOperator(MyCPInnerFunction)
                    If MyCPInnerFunction.FunctionParameters(0).ParameterValueExpression = "" Then
                        MyValueExpression = ""
                        MyValueExpression = CType(MyCPInnerFunction.FunctionParameters(0).ParameterValueNumeric, String)
                        MyValueExpression = Replace(MyValueExpression, ",", ".")
                        MyCPFunctionTemplate &= MyValueExpression
                    Else
                        MyCPFunctionTemplate &= MyCPInnerFunction.FunctionParameters(0).ParameterValueExpression
                    End If
                End If
            Case "Isolate"
                If Not MyCPInnerFunction.FunctionParameters Is Nothing AndAlso MyCPInnerFunction.FunctionParameters.Count > 0 Then
                    MyCPFunctionTemplate &= ", "
                    If MyCPInnerFunction.FunctionParameters(0).ParameterOperator = CPInnerFunction.CPInnerFunctionOperator.OperatorNot Or _
                        MyCPInnerFunction.FunctionParameters(0).ParameterOperator = CPInnerFunction.CPInnerFunctionOperator.OperatorNotIsEmpty Or _
                        MyCPInnerFunction.FunctionParameters(0).ParameterOperator = CPInnerFunction.CPInnerFunctionOperator.OperatorNotNull Then
                        MyCPFunctionTemplate &= MyCPInnerFunction.FunctionParameters(0).ParameterMembersExpression
                        MyCPFunctionTemplate &= "|)|"
                        Return MyCPFunctionTemplate
                    End If
                    ' Same condition layout as Filter, since Isolate was written as a Filter call
                    ' above.
                    MyCPFunctionTemplate &= MyCPInnerFunction.FunctionParameters(0).ParameterTupleExpression

                    MyCPFunctionTemplate &= GetParameterOperator(MyCPInnerFunction)
                    If MyCPInnerFunction.FunctionParameters(0).ParameterValueExpression = "" Then
                        MyValueExpression = ""
                        MyValueExpression = CType(MyCPInnerFunction.FunctionParameters(0).ParameterValueNumeric, String)
                        MyValueExpression = Replace(MyValueExpression, ",", ".")
                        MyCPFunctionTemplate &= MyValueExpression
                    Else
                        MyCPFunctionTemplate &= MyCPInnerFunction.FunctionParameters(0).ParameterValueExpression
                    End If
                End If
            Case "DDLevel"  'drill down level
                If Not MyCPInnerFunction.FunctionParameters Is Nothing AndAlso MyCPInnerFunction.FunctionParameters.Count > 0 Then
                    ' The comma and pipe separate the braced inner set from Generate's second
                    ' argument.
                    MyCPFunctionTemplate &= ",|"

                    Dim MyStr_RemovedInnerFunction As String = ""
                    Dim MyStr_Arr() As String
                    ' Only the segment after the first || is kept; without a || the whole members
                    ' expression is used unchanged.
                    MyStr_Arr = Split(MyCPInnerFunction.FunctionParameters(0).ParameterMembersExpression, "||") ' remove inner function Generate
                    If MyStr_Arr.Length > 1 Then
                        MyStr_RemovedInnerFunction = MyStr_Arr(1)
                        MyCPFunctionTemplate = MyCPFunctionTemplate & MyStr_RemovedInnerFunction
                    Else
                        MyCPFunctionTemplate &= MyCPInnerFunction.FunctionParameters(0).ParameterMembersExpression
                    End If


                    ' -8888 needs nothing extra because the final |)| closes Generate. -888 closes
                    ' Generate and the outer set opened with Hierarchize, so the final |)| then
                    ' closes Hierarchize.
                    If MyCPInnerFunction.FunctionParameters(0).ParameterValueNumeric = -8888 Then 'GenerateSingleLevel
                    ElseIf MyCPInnerFunction.FunctionParameters(0).ParameterValueNumeric = -888 Then 'Allchildren
                        MyCPFunctionTemplate &= ")" & vbCrLf & "}" & vbCrLf
                    End If
                End If
        End Select
        ' Closing token for every path that has not already returned.
        MyCPFunctionTemplate &= "|)|"
        Return MyCPFunctionTemplate
    End Function

    ''' <summary>
    ''' Builds only the argument part of the function, without the function name or the inner set.
    ''' The text differs from GetFunctionMdx: values are not comma-corrected, TopCount has no
    ''' leading comma, and Filter and Isolate negations become caption conditions.
    ''' </summary>
    Private Function GetFunctionTemplate(ByRef MyParserFunction As CPInnerFunction) As String
        Dim MyFunctionTemplate As String = ""
        Select Case MyParserFunction.FunctionName
            ' Example: value 10 and tuple [Measures].[X] give 10, [Measures].[X].
            Case "TopCount", "TopPercent", "TopSum", "BottomCount", "BottomPercent", "BottomSum"
                If Not MyParserFunction.FunctionParameters Is Nothing AndAlso MyParserFunction.FunctionParameters.Count > 0 Then
                    If MyParserFunction.FunctionParameters(0).ParameterValueExpression = "" Then
                        MyFunctionTemplate &= MyParserFunction.FunctionParameters(0).ParameterValueNumeric
                    Else
                        MyFunctionTemplate &= MyParserFunction.FunctionParameters(0).ParameterValueExpression
                    End If

                    MyFunctionTemplate &= ", "
                    MyFunctionTemplate &= MyParserFunction.FunctionParameters(0).ParameterTupleExpression
                End If

            Case "NonEmpty"
                If Not MyParserFunction.FunctionParameters Is Nothing AndAlso MyParserFunction.FunctionParameters.Count > 0 Then
                    MyFunctionTemplate &= ", "
                    MyFunctionTemplate &= MyParserFunction.FunctionParameters(0).ParameterTupleExpression_NonEmpty
                End If
            Case "Head", "Tail"
                If Not MyParserFunction.FunctionParameters Is Nothing AndAlso MyParserFunction.FunctionParameters.Count > 0 Then
                    If MyParserFunction.FunctionParameters(0).ParameterValueExpression = "" Then
                        MyFunctionTemplate &= MyParserFunction.FunctionParameters(0).ParameterValueNumeric
                    Else
                        MyFunctionTemplate &= MyParserFunction.FunctionParameters(0).ParameterValueExpression
                    End If
                End If
            Case "Order"
                If Not MyParserFunction.FunctionParameters Is Nothing AndAlso MyParserFunction.FunctionParameters.Count > 0 Then
                    ' Order contributes nothing when the first parameter's expression is empty,
                    ' not even a direction.
                    If MyParserFunction.FunctionParameters(0).ParameterExpression <> "" Then
                        ' The item name is cut at its first " -"; only that leading part is
                        ' compared with OrderByABC.
                        Dim MySpit() As String = Split(MyParserFunction.FunctionItemName, " -")
                        If Not MySpit(0) Is Nothing Then
                            If MySpit(0) = "OrderByABC" Then
                                MyFunctionTemplate = MyParserFunction.FunctionParameters(0).ParameterExpression
                                MyFunctionTemplate = Replace(MyFunctionTemplate, ".CurrentMember.Name", "")
                                MyFunctionTemplate = Replace(MyFunctionTemplate, vbCrLf, "")
                                ' For OrderByABC the result is just ABC, with the sort direction
                                ' appended below, for example ABC, ASC.
                                MyFunctionTemplate = "ABC"
                            Else
                                MyFunctionTemplate = MyFunctionTemplate & ", " & MyParserFunction.FunctionParameters(0).ParameterExpression
                            End If
                        Else
                            MyFunctionTemplate = MyFunctionTemplate & ", " & MyParserFunction.FunctionParameters(0).ParameterExpression
                        End If
                        ' With one parameter, BDESC, DESC and ASC pass through and anything else,
                        ' including an empty value, becomes BASC. With two parameters the second
                        ' one's ValueExpression is appended as given.
                        Select Case MyParserFunction.FunctionParameters.Count - 1
                            Case 0
                                If MyParserFunction.FunctionParameters(0).ParameterValueExpression = "BDESC" Then
                                    MyFunctionTemplate = MyFunctionTemplate & ", BDESC"
                                ElseIf MyParserFunction.FunctionParameters(0).ParameterValueExpression = "DESC" Then
                                    MyFunctionTemplate = MyFunctionTemplate & ", DESC"
                                ElseIf MyParserFunction.FunctionParameters(0).ParameterValueExpression = "ASC" Then
                                    MyFunctionTemplate = MyFunctionTemplate & ", ASC"
                                Else
                                    MyFunctionTemplate = MyFunctionTemplate & ", BASC"
                                End If

                            Case 1
                                MyFunctionTemplate = MyFunctionTemplate & " ," & MyParserFunction.FunctionParameters(1).ParameterValueExpression
                        End Select
                    End If
                End If
            Case "Filter"
                If Not MyParserFunction.FunctionParameters Is Nothing AndAlso MyParserFunction.FunctionParameters.Count > 0 Then
                    If MyParserFunction.FunctionParameters(0).ParameterOperator = CPInnerFunction.CPInnerFunctionOperator.OperatorNot Then
                        Dim MystringCaption1 As String = MyParserFunction.FunctionParameters(0).ParameterMembersExpression
                        Dim MyStringCaption2 As String = ""
                        ' The captions follow a CAPTIONS marker inside ParameterExpression; only
                        ' the segment after the first marker is used, and without a marker it
                        ' stays empty.
                        Dim MySpit2() As String = Split(MyParserFunction.FunctionParameters(0).ParameterExpression, "CAPTIONS")
                        If MySpit2.Length > 1 Then
                            MyStringCaption2 = MySpit2(1)
                        End If
                        ' Above 77777770 the members expression in parentheses is used in place of
                        ' the captions.
                        If MyParserFunction.FunctionParameters(0).ParameterValueNumeric > 77777770 Then
                            MyStringCaption2 = "(" & MyParserFunction.FunctionParameters(0).ParameterMembersExpression & ")"
                        Else
                            ' Pipe-separated captions are ORed and negated: CAPTIONSA|B gives NOT
                            ' (A OR B).
                            MyStringCaption2 = "NOT (" & Replace(MyStringCaption2, "|", " OR ") & ")"
                        End If
                        MyFunctionTemplate = MyFunctionTemplate & MyStringCaption2
                        Return MyFunctionTemplate
                    ElseIf MyParserFunction.FunctionParameters(0).ParameterOperator = CPInnerFunction.CPInnerFunctionOperator.OperatorNotIsEmpty Or _
                        MyParserFunction.FunctionParameters(0).ParameterOperator = CPInnerFunction.CPInnerFunctionOperator.OperatorNotNull Then
                        Dim MyStr_IsEmpty As String = "IsEmpty"
                        If MyParserFunction.FunctionParameters(0).ParameterOperator = CPInnerFunction.CPInnerFunctionOperator.OperatorNotNull Then MyStr_IsEmpty = "null"
                        Dim MystringCaption1 As String = MyParserFunction.FunctionParameters(0).ParameterMembersExpression
                        Dim MyStringCaption2 As String = ""
                        Dim MySpit() As String = Split(MyParserFunction.FunctionParameters(0).ParameterExpression, "CAPTIONS")
                        If MySpit.Length > 1 Then
                            MyStringCaption2 = MySpit(1)
                        End If

                        ' Example: captions A|B with OperatorNotIsEmpty give NOT IsEmpty(A, B),
                        ' and with OperatorNotNull they give NOT null(A, B).
                        MyStringCaption2 = "NOT " & MyStr_IsEmpty & "(" & Replace(MyStringCaption2, "|", ", ") & ")"
                        MyFunctionTemplate = MyStringCaption2
                        Return MyFunctionTemplate
                    End If
                    ' Non-negated filters read as tuple, operator and value, for example
                    ' [Measures].[X] > 5.
                    MyFunctionTemplate &= MyParserFunction.FunctionParameters(0).ParameterTupleExpression
                    MyFunctionTemplate &= GetParameterOperator(MyParserFunction)
                    If MyParserFunction.FunctionParameters(0).ParameterValueExpression = "" Then
                        MyFunctionTemplate &= MyParserFunction.FunctionParameters(0).ParameterValueNumeric
                    Else
                        MyFunctionTemplate &= MyParserFunction.FunctionParameters(0).ParameterValueExpression
                    End If
                End If
            Case "Isolate"
                If Not MyParserFunction.FunctionParameters Is Nothing AndAlso MyParserFunction.FunctionParameters.Count > 0 Then
                    If MyParserFunction.FunctionParameters(0).ParameterOperator = CPInnerFunction.CPInnerFunctionOperator.OperatorNot Then
                        Dim MystringCaption1 As String = MyParserFunction.FunctionParameters(0).ParameterMembersExpression
                        Dim MyStringCaption2 As String = ""
                        Dim MySpit2() As String = Split(MyParserFunction.FunctionParameters(0).ParameterExpression, "CAPTIONS")
                        If MySpit2.Length > 1 Then
                            MyStringCaption2 = MySpit2(1)
                        End If
                        If MyParserFunction.FunctionParameters(0).ParameterValueNumeric > 77777770 Then
                            MyStringCaption2 = "(" & MyParserFunction.FunctionParameters(0).ParameterMembersExpression & ")"
                        Else
                            ' Unlike Filter, the Isolate caption list is not prefixed with NOT:
                            ' CAPTIONSA|B gives (A OR B).
                            MyStringCaption2 = "(" & Replace(MyStringCaption2, "|", " OR ") & ")"
                        End If
                        MyFunctionTemplate &= MyStringCaption2
                        Return MyFunctionTemplate
                    ElseIf MyParserFunction.FunctionParameters(0).ParameterOperator = CPInnerFunction.CPInnerFunctionOperator.OperatorNotIsEmpty Or _
                        MyParserFunction.FunctionParameters(0).ParameterOperator = CPInnerFunction.CPInnerFunctionOperator.OperatorNotNull Then
                        Dim MyStr_IsEmpty As String = "IsEmpty"
                        If MyParserFunction.FunctionParameters(0).ParameterOperator = CPInnerFunction.CPInnerFunctionOperator.OperatorNotNull Then MyStr_IsEmpty = "null"
                        Dim MystringCaption1 As String = MyParserFunction.FunctionParameters(0).ParameterMembersExpression
                        Dim MyStringCaption2 As String = ""
                        Dim MySpit() As String = Split(MyParserFunction.FunctionParameters(0).ParameterExpression, "CAPTIONS")
                        If MySpit.Length > 1 Then
                            MyStringCaption2 = MySpit(1)
                        End If

                        MyStringCaption2 = "NOT " & MyStr_IsEmpty & "(" & Replace(MyStringCaption2, "|", ", ") & ")"
                        MyFunctionTemplate = MyStringCaption2
                        Return MyFunctionTemplate
                    End If
                    MyFunctionTemplate &= MyParserFunction.FunctionParameters(0).ParameterTupleExpression
                    MyFunctionTemplate &= GetParameterOperator(MyParserFunction)
                    If MyParserFunction.FunctionParameters(0).ParameterValueExpression = "" Then
                        MyFunctionTemplate &= MyParserFunction.FunctionParameters(0).ParameterValueNumeric
                    Else
                        MyFunctionTemplate &= MyParserFunction.FunctionParameters(0).ParameterValueExpression
                    End If
                End If
            ' Unlike the other cases there is no null or count check, so DDLevel needs at least
            ' one parameter.
            Case "DDLevel" 'drill down level
                Dim MyLevel As String = ""
                MyLevel = MyParserFunction.FunctionParameters(0).ParameterMembersExpression
                ' Matches the part kept by GetFunctionMdx: only the text after the first ||
                ' remains.
                If MyLevel.Contains("||") Then
                    Dim MyArr() As String = Split(MyLevel, "||")
                    If MyArr.Length > 1 Then
                        MyLevel = MyArr(1)
                    End If
                End If
                MyLevel = Replace(MyLevel, vbCrLf, "") 'replaced some string from split for Generate MDX
                ' Example: Descendants([Time].[2020],[Month], SELF) splits into
                ' Descendants([Time].[2020 and Month], SELF); the second part becomes Month once
                ' the SELF suffix and the brackets are removed.
                Dim MyArr2() As String = Split(MyLevel, "],[")
                If MyArr2.Length > 1 Then
                    MyLevel = MyArr2(1)
                    MyLevel = Replace(MyLevel, ", SELF)", "")
                    MyLevel = Replace(MyLevel, "[", "")
                    MyLevel = Replace(MyLevel, "]", "")
                Else
                    ' Without "],[" the wrapper is stripped directly: Descendants([Month], SELF)
                    ' also gives Month.
                    MyLevel = Replace(MyLevel, "Descendants(", "")
                    MyLevel = Replace(MyLevel, ", SELF)", "")
                    MyLevel = Replace(MyLevel, "[", "")
                    MyLevel = Replace(MyLevel, "]", "")
                End If
                MyFunctionTemplate &= MyLevel
        End Select

        Return MyFunctionTemplate
    End Function

    ''' <summary>
    ''' Maps the first parameter's operator to its MDX comparison symbol padded with spaces. The
    ''' negation operators and any other unmapped value give an empty string. It indexes
    ''' FunctionParameters(0) without checking, and both callers check for at least one parameter
    ''' first.
    ''' </summary>
    Private Function GetParameterOperator(ByVal MyParserFunction As CPInnerFunction) As String
        Dim MyParameterOperator As String = ""
        Select Case MyParserFunction.FunctionParameters(0).ParameterOperator
            Case CPInnerFunction.CPInnerFunctionOperator.OperatorDifferent
                MyParameterOperator = " <> "
            Case CPInnerFunction.CPInnerFunctionOperator.OperatorEqual
                MyParameterOperator = " = "
            Case CPInnerFunction.CPInnerFunctionOperator.OperatorLess
                MyParameterOperator = " < "
            Case CPInnerFunction.CPInnerFunctionOperator.OperatorLessOrEqual
                MyParameterOperator = " <= "
            Case CPInnerFunction.CPInnerFunctionOperator.OperatorMore
                MyParameterOperator = " > "
            Case CPInnerFunction.CPInnerFunctionOperator.OperatorMoreOrEqual
                MyParameterOperator = " >= "
            Case CPInnerFunction.CPInnerFunctionOperator.OperatorNone
                MyParameterOperator = " none "
        End Select
        Return MyParameterOperator
    End Function
#End Region

    ''' <summary>
    ''' Joins the entries with a ten-space indent and || after each one, removes the trailing ||,
    ''' then turns every || into a line break. {"A","B"} gives two indented lines, A and B.
    ''' </summary>
    Public ReadOnly Property HierarchyErrorString As String
        Get
            Dim MyString As String = ""
            For Each MySrt As String In TupleHierarchiesStrings
                MyString &= "          " & MySrt & "||"
            Next
            ' Needs at least one entry: with none, Length - 2 is negative and Substring throws
            ' ArgumentOutOfRangeException. A || inside an entry also becomes a line break.
            MyString = MyString.Substring(0, MyString.Length - 2)
            MyString = Replace(MyString, "||", vbCrLf)
            Return MyString
        End Get
    End Property

    ''' <summary>
    ''' Same layout as HierarchyErrorString, applied to TupleMembersStrings, with the same need for
    ''' at least one entry.
    ''' </summary>
    Public ReadOnly Property MembersErrorString As String
        Get
            Dim MyString As String = ""
            For Each MySrt As String In TupleMembersStrings
                MyString &= "          " & MySrt & "||"
            Next
            MyString = MyString.Substring(0, MyString.Length - 2)
            MyString = Replace(MyString, "||", vbCrLf)
            Return MyString
        End Get
    End Property

    ''' <summary>
    ''' Same layout again, applied to TupleCaptionStrings; an empty collection makes the Substring
    ''' call throw.
    ''' </summary>
    Public ReadOnly Property CaptionErrorString As String
        Get
            Dim MyString As String = ""
            For Each MySrt As String In TupleCaptionStrings
                MyString &= "          " & MySrt & "||"
            Next
            MyString = MyString.Substring(0, MyString.Length - 2)
            MyString = Replace(MyString, "||", vbCrLf)
            Return MyString
        End Get
    End Property

End Class
