''' <summary>
''' Models parsed function calls such as crossjoin or order. Each class registers ordered Rule
''' objects whose alternatives are instances built with the Boolean constructors, and OnRuleOk
''' reports each rule match back to the class. FunctionExpression keeps the name from its first
''' rule, exposes the bracketed operands through FunctionArguments, and classifies the call as
''' tuple, set or tuple-set through ReturnType. ReturnType and ContainsTuples call each other down
''' the argument tree, and GetTuples walks the same tree through Tuples to expand tuple calls into
''' cartesian products.
''' </summary>
Public Class FunctionExpression : Inherits ExpressionWithArguments
    ''' <summary>
    ''' Expression accepted by rule 0, the name rule; while it stays Nothing, FunctionName reports
    ''' crossjoin.
    ''' </summary>
    Dim mvarFunctionName As Expression
    Public Sub New()
        ' Rules are indexed in the order added: 0 name, 1 opening bracket, 2 argument, 3 comma, 4
        ' closing bracket; the comma rule's third constructor argument, 2, equals the argument
        ' rule's position.
        Dim Rule As Rule
        Rule = New Rule("function name", True, -1, False)
        Rule.Add(New WordExpression(""))
        Rule.Add(New MemberExpression)
        Rule.Add(New KeywordArgumentsExpression)
        Rules.Add(Rule)

        Rule = New Rule("(", False, -1, False)
        Rule.Add(New BracketExpression("("))
        Rules.Add(Rule)
        Rule = New Rule("argument", True, -1, False)
        Rule.Add(New WordExpression(""))
        Rule.Add(New StringExpression)
        Rule.Add(New MemberExpression)

        ' Nested alternatives use the Boolean constructors, which add no rules; calling the
        ' parameterless constructor here would build another full rule set and recurse without
        ' end.
        Rule.Add(New FunctionExpression(True))
        Rule.Add(New SetFunctionExpression(True))
        Rule.Add(New VirtualFunctionExpression(True))

        Rule.Add(New MDXDocumentExpression(True))
        Rule.Add(New CaseExpression(True))
        Rule.Add(New QuotedExpression)
        Rule.Add(New AsExpression(True))
        Rule.Add(New MeasureDefinition)
        Rule.Add(New DimensionDefinition)
        Rule.Add(New LevelDefinition)
        Rule.Add(New MemberDefinition)
        Rule.Add(New ParameterExpression(True))
        Rules.Add(Rule)
        Rule = New Rule(",", True, 2, True)
        Rule.Add(New DelimiterExpression(","))
        Rules.Add(Rule)
        Rule = New Rule(")", False, -1, False)
        Rule.Add(New BracketExpression(")"))
        Rules.Add(Rule)

    End Sub
    ''' <summary>
    ''' Builds an instance with no rules, used as a rule alternative and as the base for subclasses
    ''' that register their own rules.
    ''' </summary>
    Public Sub New(IsDeclarationOnly As Boolean)
    End Sub
    ''' <summary>
    ''' Only rule 0, the name, is stored; every other match is accepted by returning True.
    ''' </summary>
    Friend Overrides Function OnRuleOk(RuleIndex As Integer, Expression As Expression) As Boolean
        Select Case RuleIndex
            Case 0
                mvarFunctionName = Expression
            Case Else
        End Select
        Return True

    End Function

    Public Overridable ReadOnly Property ReturnType As System.Type
        Get
            ' The name check ignores case: crossjoin, nonemptycrossjoin and strtotuple give the
            ' TupleExpression type, generate and extract the SetExpression type, anything else
            ' depends on the operands. For order(crossjoin(a, b), x) the crossjoin operand returns
            ' the tuple type, so ContainsTuples is True and the result is the TupleSetExpression
            ' type.
            Select Case FunctionName.ToLower
                Case "crossjoin", "nonemptycrossjoin", "strtotuple"
                    Return New TupleExpression().GetType
                Case "generate", "extract"
                    Return New SetExpression().GetType
                Case Else
                    If ContainsTuples(Me) Then
                        Return New TupleSetExpression().GetType
                    Else
                        Return New SetExpression().GetType
                    End If
            End Select
        End Get
    End Property
    ''' <summary>
    ''' True when any call operand returns a tuple or tuple-set type, or returns a set type and
    ''' itself contains tuples, checked recursively through ReturnType. Word and member operands
    ''' never count, so order(a, b) with plain members gives False.
    ''' </summary>
    Public Shared Function ContainsTuples(FunctionExpression As FunctionExpression) As Boolean
        Dim A As Expression
        Dim SetType As Type = New SetExpression().GetType
        Dim TupleSetType As System.Type
        Dim TupleType As Type = New TupleExpression().GetType
        TupleSetType = New TupleSetExpression().GetType
        For Each A In FunctionExpression.FunctionArguments
            If TypeOf A Is FunctionExpression Then
                If CType(A, FunctionExpression).ReturnType Is TupleSetType Then
                    Return True
                End If
                If CType(A, FunctionExpression).ReturnType Is TupleType Then
                    Return True
                End If
                If CType(A, FunctionExpression).ReturnType Is SetType Then
                    If ContainsTuples(CType(A, FunctionExpression)) Then
                        Return True
                    End If
                End If

            End If
        Next A
        Return False
    End Function
    Friend Overrides Sub OnArgument(Argument As Expression)
        MyBase.OnArgument(Argument)

    End Sub

    ''' <summary>
    ''' First WordExpression appearing before any bracket, i.e. the name in name(...); Nothing if a
    ''' bracket comes first or there is no word.
    ''' </summary>
    Private ReadOnly Property FunctionNameExpression As Expression
        Get
            Dim A As Expression
            For Each A In Arguments
                If TypeOf A Is WordExpression Then
                    Return A
                ElseIf TypeOf A Is BracketExpression Then
                    Return Nothing
                End If
            Next A
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property Tuples As List(Of TupleExpression)
        Get
            Return GetTuples(Me)
        End Get
    End Property
    ''' <summary>
    ''' Tuple-set calls gather the Tuples of their call operands (only the first operand for order),
    ''' tuple calls form the cartesian product of their operands, set calls become one tuple holding
    ''' the call itself, and any other type gives an empty list.
    ''' </summary>
    Public Shared Function GetTuples(FunctionExpression As FunctionExpression) As List(Of TupleExpression)
        Dim Tuples As New List(Of TupleExpression)
        Dim E As Expression
        Dim Ts As List(Of TupleExpression)
        Dim T As TupleExpression
        Dim FunctionType As System.Type = FunctionExpression.ReturnType
        If FunctionType Is New TupleSetExpression().GetType Then
            If FunctionExpression.FunctionName.ToLower = "order" Then
                If FunctionExpression.Arguments.Count > 0 Then
                    E = FunctionExpression.FunctionArguments(0)
                    If TypeOf E Is FunctionExpression Then
                        Ts = CType(E, FunctionExpression).Tuples
                        Tuples.AddRange(Ts)
                    End If
                End If
            Else
                For Each E In FunctionExpression.FunctionArguments
                    If TypeOf E Is FunctionExpression Then
                        Ts = CType(E, FunctionExpression).Tuples
                        Tuples.AddRange(Ts)
                    Else
                        'Generate, Extract, Descendants etc.
                    End If
                Next E
            End If
        ElseIf FunctionType Is New TupleExpression().GetType Then 'i.e. StrToTuple
            ' Each operand becomes a list of tuples, a call's own Tuples or a one-element tuple,
            ' and every accumulated tuple is concatenated with every new one. For crossjoin(a, b,
            ' c) the list goes [a], [a, b], [a, b, c]; if b gave two tuples [b1] and [b2], the
            ' result is [a, b1, c] and [a, b2, c].
            For Each E In FunctionExpression.FunctionArguments
                If TypeOf E Is FunctionExpression Then
                    Ts = CType(E, FunctionExpression).Tuples
                Else
                    T = New TupleExpression
                    T.Add(E)
                    Ts = New List(Of TupleExpression)
                    Ts.Add(T)
                End If
                Dim NTuples As New List(Of TupleExpression)
                ' With nothing accumulated yet, the new tuples are copied in as they are; an
                ' operand that adds no tuples leaves the accumulated list unchanged.
                If Tuples.Count > 0 And Ts.Count > 0 Then
                    For Each T1 In Tuples
                        For Each T2 As TupleExpression In Ts
                            Dim NT As New TupleExpression
                            For Each A In T1
                                NT.Add(A)
                            Next A
                            For Each A In T2
                                NT.Add(A)
                            Next A
                            NTuples.Add(NT)
                        Next T2
                    Next T1
                    Tuples.Clear()
                    Tuples.AddRange(NTuples)
                ElseIf Ts.Count > 0 Then
                    For Each T1 In Ts
                        Dim NT As New TupleExpression
                        For Each A In T1
                            NT.Add(A)
                        Next A
                        NTuples.Add(NT)
                    Next T1
                    Tuples.Clear()
                    Tuples.AddRange(NTuples)
                End If
            Next E
        ElseIf FunctionType Is New SetExpression().GetType Then
            ' A set call is kept whole as a one-element tuple, not expanded.
            T = New TupleExpression
            T.Add(FunctionExpression)
            Tuples.Add(T)
        End If
        Return Tuples
    End Function


    Public Overridable ReadOnly Property FunctionName() As String
        Get
            If mvarFunctionName Is Nothing Then
                If FunctionArguments.Count > 1 Then
                    Return "crossjoin"
                Else
                    Return "crossjoin"
                End If
            End If
            Return mvarFunctionName.Expression

        End Get

    End Property

    ''' <summary>
    ''' Keeps word, member and call arguments after the first bracket, so the name and all brackets,
    ''' commas and strings drop out; subclasses of FunctionExpression pass the TypeOf test. For
    ''' order ( x , desc ) the result is [x, desc].
    ''' </summary>
    Public Overridable ReadOnly Property FunctionArguments() As List(Of Expression)
        Get
            Dim List As New List(Of Expression)
            Dim Argument As Expression
            Dim Bracket As Boolean = False
            For Each Argument In Arguments
                If TypeOf Argument Is BracketExpression Then
                    Bracket = True
                End If
                If Bracket Then
                    If TypeOf Argument Is WordExpression Then
                        List.Add(Argument)
                    ElseIf TypeOf Argument Is MemberExpression Then
                        List.Add(Argument)
                    ElseIf TypeOf Argument Is FunctionExpression Then
                        List.Add(Argument)
                    End If
                End If
            Next Argument
            Return List
        End Get
    End Property

End Class


''' <summary>
''' Operator expression treated as a function: operands on both sides of an OperatorExpression, or
''' only the right one when unary; name and return type come from the operator.
''' </summary>
Public Class VirtualFunctionExpression : Inherits FunctionExpression
    Dim mvarOperand1 As Expression
    Dim mvarOperand2 As Expression
    Dim mvarIsUnary As Boolean

    ''' <summary>
    ''' Implicitly runs FunctionExpression's parameterless constructor, so this instance carries the
    ''' function-call rules, not the operator rules.
    ''' </summary>
    Public Sub New()

    End Sub
    ''' <summary>
    ''' Starts from an empty rule list; binary instances use left operand 0, operator 1, right
    ''' operand 2, while unary ones omit the left rule so operator is 0 and operand 1, matching
    ''' OnRuleOk.
    ''' </summary>
    Public Sub New(IsUnary As Boolean, IsDeclarationOnly As Boolean)
        MyBase.New(True)
        mvarIsUnary = IsUnary
        Dim Rule As Rule
        If IsUnary = False Then
            Rule = New Rule("Argument 1", False, -1, False)
            Rule.Add(New WordExpression(""))
            Rule.Add(New StringExpression)
            Rule.Add(New QuotedExpression)
            Rule.Add(New MemberExpression)
            Rule.Add(New FunctionExpression(True))
            Rule.Add(New SetFunctionExpression(True))
            Rule.Add(New VirtualFunctionExpression(True))
            Rule.Add(New CaseExpression(True))
            Rule.Add(New ParameterExpression(True))
            Rule.Add(New KeywordExpression(""))
            Rule.Add(New KeywordArgumentsExpression(""))

            Rules.Add(Rule)
        End If
        Rule = New Rule("Operator", False, -1, False)
        Rule.Add(New OperatorExpression("", False))
        Rules.Add(Rule)
        Rule = New Rule("Argument 2", False, -1, False)
        Rule.Add(New WordExpression(""))
        Rule.Add(New StringExpression)
        Rule.Add(New QuotedExpression)
        Rule.Add(New MemberExpression)
        Rule.Add(New FunctionExpression(True))
        Rule.Add(New SetFunctionExpression(True))
        Rule.Add(New VirtualFunctionExpression(True))
        Rule.Add(New CaseExpression(True))
        Rule.Add(New ParameterExpression(True))

        Rules.Add(Rule)


    End Sub
    Public Sub New(IsDeclarationOnly As Boolean)
        MyBase.New(True)
    End Sub
    ''' <summary>
    ''' The base OnRuleOk is not called, so mvarFunctionName stays Nothing; FunctionName is
    ''' overridden instead.
    ''' </summary>
    Friend Overrides Function OnRuleOk(RuleIndex As Integer, Expression As Expression) As Boolean
        If mvarIsUnary Then
            If RuleIndex = 1 Then
                mvarOperand2 = Expression
            End If
        ElseIf RuleIndex = 0 Then
            mvarOperand1 = Expression
        ElseIf RuleIndex = 2 Then
            mvarOperand2 = Expression
        End If
        Return True
    End Function
    Public ReadOnly Property Operand1 As Expression
        Get
            Return mvarOperand1
        End Get
    End Property

    Public ReadOnly Property Operand2 As Expression
        Get
            Return mvarOperand2
        End Get
    End Property
    ''' <summary>
    ''' Uses the first OperatorExpression. Arithmetic under any WithMemberExpression ancestor gives
    ''' the numeric type; elsewhere * gives the tuple type, while +, - and / give the tuple-set type
    ''' if an operand call returns the tuple type, else the set type. : and &amp; give the set type,
    ''' other operators the boolean type, no operator Nothing.
    ''' </summary>
    Public Overrides ReadOnly Property ReturnType As System.Type
        Get
            Dim A As Expression
            Dim Function2 As ExpressionWithArguments

            Dim TupleType As Type = New TupleExpression().GetType
            Dim TupleSetType As System.Type = New TupleSetExpression().GetType
            Dim Op As String

            For Each A In Arguments
                If TypeOf A Is OperatorExpression Then
                    Op = A.Expression
                    If Op = "*" OrElse Op = "+" OrElse Op = "-" OrElse Op = "/" Then
                        Function2 = ParentExpression
                        Do While Not Function2 Is Nothing
                            If TypeOf Function2 Is WithMemberExpression Then
                                Return New NumericExpression().GetType
                            End If
                            Function2 = Function2.ParentExpression
                        Loop
                        If A.Expression = "*" Then
                            'Crossjoin which result type depends on input type, i.e. tuple or set
                            Return New TupleExpression().GetType
                        End If
                        For Each Argument As Expression In CType(A.ParentExpression, FunctionExpression).FunctionArguments
                            If TypeOf Argument Is FunctionExpression Then
                                If CType(Argument, FunctionExpression).ReturnType Is TupleType Then
                                    Return TupleSetType
                                End If
                            End If
                        Next Argument
                        Return New SetExpression().GetType
                    ElseIf Op = ":" Then
                        Return New SetExpression().GetType
                    ElseIf Op = "&" Then
                        Return New SetExpression().GetType
                    Else
                        'Logical expression (And, Or)
                        Return New BooleanExpression().GetType
                    End If
                End If

            Next A
            Return Nothing
        End Get

    End Property


    ''' <summary>
    ''' No bracket is required, so every word, member or call operand around the operator is
    ''' included.
    ''' </summary>
    Public Overrides ReadOnly Property FunctionArguments() As List(Of Expression)
        Get
            Dim List As New List(Of Expression)
            Dim Argument As Expression
            For Each Argument In Arguments
                If TypeOf Argument Is WordExpression Then
                    List.Add(Argument)
                ElseIf TypeOf Argument Is MemberExpression Then
                    List.Add(Argument)
                ElseIf TypeOf Argument Is FunctionExpression Then
                    List.Add(Argument)
                End If
            Next Argument
            Return List
        End Get
    End Property
    ''' <summary>
    ''' * under a WithMemberExpression ancestor is multiplication; other operators are translated
    ''' through DocumentRuleSet.Operators2Functions; with no operator the name is crossjoin.
    ''' </summary>
    Public Overrides ReadOnly Property FunctionName As String
        Get
            'Multiplication (Measure or Set)
            'Crossjoin (Set)
            Dim A As Expression
            For Each A In Arguments
                If TypeOf A Is OperatorExpression Then
                    If A.Expression = "*" Then
                        Dim P As Expression = A.ParentExpression
                        Do While Not P Is Nothing
                            If TypeOf P Is WithMemberExpression Then
                                Return "multiplication" 'crossjoin is Type.Set and multiplication type.Measure
                            End If
                            P = P.ParentExpression
                        Loop
                    End If
                    Return CType(DocumentRuleSet.Operators2Functions(A.Expression), Operator2Function).Function2
                End If
            Next A
            Return "crossjoin"

        End Get
    End Property

End Class

''' <summary>
''' Brace set literal with rules { at 0, argument at 1, comma at 2, } at 3; the comma rule's 1
''' equals the argument rule's position.
''' </summary>
Public Class SetFunctionExpression : Inherits FunctionExpression
    Public Sub New()
        MyBase.New(True)

        Dim Rule As Rule

        Rule = New Rule("{", False, -1, False)
        Rule.Add(New BracketExpression("{"))
        Rules.Add(Rule)

        Rule = New Rule("argument", True, -1, False)
        Rule.Add(New WordExpression(""))
        Rule.Add(New MemberExpression)
        Rule.Add(New FunctionExpression(True))
        Rule.Add(New SetFunctionExpression(True))
        Rule.Add(New VirtualFunctionExpression(True))
        Rule.Add(New AsExpression(True))
        Rule.Add(New ParameterExpression(True))
        Rule.Add(New StringExpression)

        Rules.Add(Rule)
        Rule = New Rule(",", True, 1, True)
        Rule.Add(New DelimiterExpression(","))
        Rules.Add(Rule)
        Rule = New Rule("}", False, -1, False)
        Rule.Add(New BracketExpression("}"))
        Rules.Add(Rule)
    End Sub
    Public Sub New(IsDeclarationOnly As Boolean)
        MyBase.New(IsDeclarationOnly)

    End Sub
    ''' <summary>
    ''' The type depends only on the elements: tuple-set when any element call returns tuples, else
    ''' set.
    ''' </summary>
    Public Overrides ReadOnly Property ReturnType As System.Type
        Get
            If ContainsTuples(Me) Then
                Return New TupleSetExpression().GetType
            Else
                Return New SetExpression().GetType
            End If
        End Get
    End Property

    Public Overrides ReadOnly Property FunctionName As String
        Get
            Return "set"
        End Get
    End Property

End Class

'Derived from FunctionExpression, so the return type is basically the right one
'But the FunctionName no truely. Now the return type of FunctionExpression depends on the FunctionName
Public Class MemberFunctionExpression : Inherits FunctionExpression
    ''' <summary>
    ''' Always the WordExpression type, while parsing uses the full function-call rules from the
    ''' parameterless base constructor.
    ''' </summary>
    Public Overrides ReadOnly Property ReturnType As System.Type
        Get
            Return New WordExpression("").GetType
        End Get
    End Property
    Public Sub New()
        MyBase.New()
    End Sub

End Class

Public Class KeywordArgumentsExpression : Inherits ExpressionWithArguments
    Dim mvarParentTypes As New Collection
    Public Sub New()
    End Sub
    Public Sub New(Keyword As String)
        ' Seeds Arguments with the keyword before any rule matches.
        Arguments.Add(New KeywordExpression(Keyword))

    End Sub
    Public Sub New(RuleSet As DocumentRuleSet)
        MyBase.New(RuleSet)

    End Sub
    Public Overrides Function CheckRules() As Boolean
        'Can be found only in FunctionExpression
        If Me.GetType.Name = New KeywordArgumentsExpression().GetType.Name Then
            Return True
        Else
            Return MyBase.CheckRules()

        End If

    End Function

End Class
