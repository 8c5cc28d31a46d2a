''' <summary>
''' Holds leaf expression kinds whose runtime types also serve as ReturnType tags, plus
''' QuotedFunctionExpression, which parses the content between two quote brackets. Its return type
''' is fixed to QuotedExpression when the content contains an invalid character, and otherwise
''' follows the first word, member or call in the content.
''' </summary>
Public Class WordExpression : Inherits PrimaryExpression
    Public Sub New(Optional Expression As String = "")
        MyBase.New(Expression)
    End Sub
End Class
Public Class BooleanExpression : Inherits PrimaryExpression
    Public Sub New()
        MyBase.New()
    End Sub
End Class
Public Class NumericExpression : Inherits PrimaryExpression
    Public Sub New()
        MyBase.New()
    End Sub
End Class
Public Class StringExpression : Inherits PrimaryExpression
    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(Expression As String)
        MyBase.New(Expression)

    End Sub
End Class
''' <summary>
''' Rules: opening quote 0, content 1, closing quote 2.
''' </summary>
Public Class QuotedFunctionExpression : Inherits FunctionExpression

    Public Sub New()
        MyBase.New(True)
        Dim Rule As Rule

        Rule = New Rule("'", False, -1, False)
        Rule.Add(New BracketExpression("'"))
        Rules.Add(Rule)
        Rule = New Rule("argument", True, -1, False)
        Rule.Add(New StringExpression)
        Rule.Add(New WordExpression(""))
        Rule.Add(New MemberExpression)
        Rule.Add(New FunctionExpression(True))
        Rule.Add(New SetFunctionExpression(True))
        Rule.Add(New VirtualFunctionExpression(True))

        Rules.Add(Rule)
        Rule = New Rule("'", False, -1, False)
        Rule.Add(New BracketExpression("'"))
        Rules.Add(Rule)
    End Sub
    Public Sub New(IsDeclarationOnly As Boolean)
        MyBase.New(IsDeclarationOnly)
    End Sub

    Public Overrides ReadOnly Property FunctionName As String
        Get
            Return "Quotes"
        End Get
    End Property

    Public Overrides Function CheckRules() As Boolean
        Return CheckRulesOfExpressionWithArguments(Me)
    End Function

    ''' <summary>
    ''' An InvalidCharacterExpression in the content fixes the return type; the base OnRuleOk still
    ''' runs.
    ''' </summary>
    Friend Overrides Function OnRuleOk(RuleIndex As Integer, Expression As Expression) As Boolean
        Select Case RuleIndex
            Case 1
                If TypeOf Expression Is InvalidCharacterExpression Then
                    mvarReturnType = New QuotedExpression().GetType
                End If
        End Select
        Return MyBase.OnRuleOk(RuleIndex, Expression)
    End Function
    Private mvarReturnType As Type
    ''' <summary>
    ''' The opening quote is a bracket, so FunctionArguments holds the content: a call yields its
    ''' ReturnType, a word or member its own type, and no operand the QuotedExpression type;
    ''' 'crossjoin(a, b)' reports the tuple type.
    ''' </summary>
    Public Overrides ReadOnly Property ReturnType As System.Type
        Get
            If mvarReturnType Is Nothing Then
                If FunctionArguments.Count > 0 Then
                    If TypeOf FunctionArguments(0) Is FunctionExpression Then
                        Return CType(FunctionArguments(0), FunctionExpression).ReturnType
                    Else
                        Return FunctionArguments(0).GetType
                    End If
                Else
                    Return New QuotedExpression().GetType
                End If
            Else
                Return mvarReturnType
            End If
        End Get
    End Property
End Class
Public Class QuotedExpression : Inherits PrimaryExpression
    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(Expression As String)
        MyBase.New(Expression)

    End Sub
End Class
