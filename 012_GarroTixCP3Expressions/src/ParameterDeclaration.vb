''' <summary>
''' Represents one parameter declaration and holds its name, type, default value, current value and
''' source as expressions. It is either built directly from strings or filled by the rule-based
''' parser. The rules set up in the constructor match a name, an "as" keyword and a datatype/default
''' group, and OnRuleOk stores what each matched rule yields. During argument parsing, OnArgument
''' takes the first primary expression as the name and sets the past-"as" flag on the next one.
''' After that it hands control back to the parent expression when it meets "as" or a comma. Value
''' is kept apart from DefaultValue, so setting Value never changes the default.
''' </summary>
Public Class ParameterDeclaration : Inherits ExpressionWithArguments
    Private mvarParameter As ParameterExpression
    Private mvarType As Expression
    Private mvarDefaultValue As Expression
    Private mvarValue As Expression
    Private mvarSource As Expression
    Private mvarWasAs As Boolean = False
    Public Sub New()
    End Sub
    Public Sub New(ByVal DeclarationOnly As Boolean)

        ' The three rules are added in order, which makes 0, 1 and 2 the indexes that OnRuleOk
        ' switches on; only the "as" rule is built with True as its second argument.
        If Not DeclarationOnly Then
            Dim t = New Rule("Name", False, -1, False)
            t.Add(New ParameterExpression(""))
            Rules.Add(t)
            t = New Rule("As keyword", True, -1, False)
            t.Add(New KeywordArgumentsExpression("as"))
            Rules.Add(t)
            t = New Rule("Datatype, default value ", False, -1, False)
            t.Add(New VirtualFunctionExpression(True))
            Rules.Add(t)
        End If
    End Sub
    Public Sub New(ByVal Name As String, type As String, value As String)
        mvarParameter = New ParameterExpression(Name)
        mvarType = New KeywordExpression(type)
        mvarDefaultValue = New WordExpression(value)
        ' Value begins as the very same expression object as DefaultValue, and the Value setter
        ' later replaces only mvarValue.
        mvarValue = mvarDefaultValue

    End Sub
    Public ReadOnly Property Name As ParameterExpression
        Get
            Return mvarParameter
        End Get
    End Property
    Public ReadOnly Property Type As Expression
        Get
            Return mvarType
        End Get
    End Property
    Public ReadOnly Property DefaultValue As Expression
        Get
            Return mvarDefaultValue
        End Get
    End Property
    Public Property Value As String
        Get
            Return mvarValue.Expression
        End Get
        Set(ByVal value As String)
            mvarValue = ExpressionWithArguments.TryParse(GetType(ExpressionWithArguments), value)

        End Set
    End Property
    Public ReadOnly Property ValueExpression As Expression
        Get
            Return mvarValue
        End Get
    End Property
    Public ReadOnly Property Source As Expression
        Get
            Return mvarSource
        End Get
    End Property
    Friend Overrides Function OnRuleOk(RuleIndex As Integer, Expression As Expression) As Boolean
        Select Case RuleIndex
            Case 0
                mvarParameter = Expression
            Case 2
                ' The first primary argument becomes the type, and each later primary that is not
                ' an operator overwrites both the default and the current value, so the last such
                ' argument wins.
                For Each arg In DirectCast(Expression, FunctionExpression).Arguments
                    If TypeOf arg Is PrimaryExpression Then

                        If mvarType Is Nothing Then
                            mvarType = arg
                        Else
                            If TypeOf arg Is OperatorExpression Then
                            Else
                                mvarDefaultValue = arg
                                mvarValue = arg
                            End If
                        End If

                    End If

                Next
            Case 3
                Dim firstExpression As Expression = Nothing

                ' This is the same scan as for rule 2, but the first primary is only skipped, and
                ' the last later non-operator primary becomes Source.
                For Each arg In DirectCast(Expression, FunctionExpression).Arguments
                    If TypeOf arg Is PrimaryExpression Then
                        If firstExpression Is Nothing Then
                            firstExpression = arg
                        Else
                            If TypeOf arg Is OperatorExpression Then
                            Else
                                mvarSource = arg
                            End If
                        End If

                    End If

                Next
            Case Else
        End Select
        Return MyBase.OnRuleOk(RuleIndex, Expression)
    End Function

    Friend Overrides Sub OnArgument(Argument As Expression)

        If TypeOf Argument Is PrimaryExpression Then
            If mvarWasAs Then
                ' Once the flag is set, "as" or a comma ends this declaration: CurrentArgument
                ' moves back to the parent, and the parent receives the token itself.
                If Argument.Expression.ToLower = "as" Or Argument.Expression = "," Then
                    CurrentArgument = ParentExpression
                    ParentExpression.OnArgument(Argument)
                Else
                    MyBase.OnArgument(Argument)
                End If

            Else
                If mvarParameter Is Nothing Then
                    mvarParameter = Argument

                Else
                    mvarWasAs = True

                End If
                MyBase.OnArgument(Argument)
            End If

        Else
            MyBase.OnArgument(Argument)
        End If

    End Sub
End Class
