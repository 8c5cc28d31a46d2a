''' <summary>
''' Holds the document root, the dotted member reference, and the classes whose runtime types are
''' used as ReturnType tags for sets, tuples and tuple sets. MemberExpression builds a dotted name
''' one part at a time: OnRuleOk records each accepted part in Words and adjusts its rules, while
''' OnArgument decides whether an incoming expression stays in the member or goes back to the
''' parent. TupleExpression is a plain list filled by FunctionExpression.GetTuples.
''' </summary>
Public Class Document : Inherits ExpressionWithArguments

    Public Sub New()
    End Sub
    Public Sub New(RuleSet As DocumentRuleSet)
        MyBase.New(RuleSet)

    End Sub


    Public Overridable Sub Load(Expression As String)
    End Sub

End Class


Public Class MemberExpression : Inherits ExpressionWithArguments
    ''' <summary>
    ''' True while a plain word may follow; set after a separator or &amp;, cleared once a part is
    ''' accepted.
    ''' </summary>
    Dim mvarWordExpected As Boolean = True
    Dim mvarWords As New List(Of Expression)
    ''' <summary>
    ''' Rule 0 takes a name part, rule 1 the dot, whose 0 equals the part rule's position; the
    ''' nested MemberExpression uses the Boolean constructor, which adds no rules, so construction
    ''' does not recurse.
    ''' </summary>
    Public Sub New()
        Dim Rule As Rule
        Rule = New Rule("Argument", False, -1, False)
        Rule.Add(New WordExpression(""))
        Rule.Add(New MemberExpression(True))
        Rule.Add(New FunctionExpression(True))
        Rule.Add(New SetFunctionExpression(True))
        Rules.Add(Rule)
        Rule = New Rule(".", True, 0, True)
        Rule.Add(New MemberSeparatorExpression("."))

        Rules.Add(Rule)


    End Sub
    Public Sub New(DeclarationOnly As Boolean)
    End Sub
    Public Sub New(RuleSet As DocumentRuleSet)
        MyBase.New(RuleSet)

    End Sub
    Friend Property WordExpected As Boolean
        Get
            Return mvarWordExpected
        End Get
        Set(value As Boolean)
            mvarWordExpected = value

        End Set
    End Property
    Public ReadOnly Property Words As List(Of Expression)
        Get
            Return mvarWords
        End Get
    End Property
    ''' <summary>
    ''' The first part adds a VirtualFunctionExpression alternative to rule 0, once per instance
    ''' since Words is non-empty afterwards; a later operator part sets GotoRule 0. A matched dot
    ''' sets MakeNextNecessary on rule 1.
    ''' </summary>
    Friend Overrides Function OnRuleOk(RuleIndex As Integer, Expression As Expression) As Boolean
        If RuleIndex = 0 Or RuleIndex = 2 Then
            If mvarWords.Count = 0 Then
                Rules(0).Add(New VirtualFunctionExpression(True))
            ElseIf TypeOf Expression Is VirtualFunctionExpression Then
                Rules(0).GotoRule = 0
            End If
            mvarWords.Add(Expression)
        ElseIf RuleIndex = 1 Then
            Rules(1).MakeNextNecessary = True
        End If

        Return MyBase.OnRuleOk(RuleIndex, Expression)
    End Function
    ''' <summary>
    ''' Dots and &amp; keep the member open for another word; other operators and an unexpected
    ''' second word go to the parent, which becomes the current argument. For [A].[B] * [C], [A],
    ''' the dot and [B] stay and * goes to the parent.
    ''' </summary>
    Friend Overrides Sub OnArgument(Argument As Expression)
        If TypeOf Argument Is MemberSeparatorExpression Then
            mvarWordExpected = True
            Arguments.Add(Argument)
        ElseIf TypeOf Argument Is OperatorExpression Then
            If Argument.Expression = "&" Then
                mvarWordExpected = True
                Arguments.Add(Argument)
            Else
                CurrentArgument = ParentExpression
                CurrentArgument.OnArgument(Argument)
            End If
        ElseIf TypeOf Argument Is SecondaryExpression Then
            'ParameterExpression
            Arguments.Add(Argument)
        ElseIf mvarWordExpected Or TypeOf Argument Is FunctionExpression Or TypeOf Argument Is MemberExpression Then
            Arguments.Add(Argument)
            mvarWordExpected = False
        Else
            CurrentArgument = ParentExpression
            CurrentArgument.OnArgument(Argument)
        End If
    End Sub

End Class

Public Class SetExpression : Inherits PrimaryExpression

    Private ReadOnly Property DimensionArgument As Expression
        Get
            Return Nothing
        End Get
    End Property
    Private ReadOnly Property LevelArgument As Expression
        Get
            Return Nothing
        End Get
    End Property
    Private ReadOnly Property HierarchyArgument As Expression
        Get
            Return Nothing
        End Get
    End Property

    Private Function m_GetLevelArgument() As Expression
        Return Nothing

    End Function
    Public ReadOnly Property DimensionUniqueName As String
        Get
            Return Nothing
        End Get
    End Property
    Public ReadOnly Property HierarchyUniqueName As String
        Get
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property LevelUniqueName As String
        Get
            Return Nothing
        End Get
    End Property

End Class

''' <summary>
''' Ordered parts of one tuple; GetTuples builds these by concatenating operand tuples.
''' </summary>
Public Class TupleExpression : Inherits List(Of Expression)
    'Tuples can be regarded as subtypes of sets
    'Tuple is a set qualifying the members of other sets with specific members
End Class

Public Class TupleSetExpression : Inherits ExpressionWithArguments
    'This class was introduced with the addition of the Order function
End Class
