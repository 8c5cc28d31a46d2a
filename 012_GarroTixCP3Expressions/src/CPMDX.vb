''' <summary>
''' Parses a parameterised MDX document: an optional cp_mdx keyword, parameter declarations
''' separated by commas, then the MDX document itself. Load tokenises the text, and OnArgument and
''' OnRuleOk capture the declared parameters and the document while rules are matched. Load then
''' checks that the parsed text rebuilds the input, reports unclosed brackets and checks rules. It
''' ends by flagging parameters whose default values refer back to themselves. CompiledDocument
''' returns a copy of the document with each declared parameter reference replaced by that
''' parameter's value.
''' </summary>
Public Class CPMDX
    Inherits Document
    Dim mvarDocument As MDXDocumentExpression
    ''' <summary>
    ''' Filled in OnRuleOk as Parameter declarations match, and read by the cycle check in Load and
    ''' by CompiledDocument.
    ''' </summary>
    Dim mvarParameters As New Parameters
    Public Sub New()
        MyBase.New(New MDXDocumentRuleSet)

        Dim R As Rule
        R = New Rule("cp_mdx", True, 2, False)
        R.Add(New KeywordArgumentsExpression("cp_mdx"))
        Rules.Add(R)

        R = New Rule("MDX Document", True, 6, False)
        R.Add(New MDXDocumentExpression(True))
        Rules.Add(R)

        R = New Rule("Parameter", True, 3, False)
        R.Add(New ParameterDeclaration(True))
        Rules.Add(R)

        R = New Rule(",", True, 2, True)
        R.Add(New DelimiterExpression(","))
        Rules.Add(R)

        R = New Rule("As keyword", False, -1, True)
        R.Add(New KeywordArgumentsExpression("as"))
        Rules.Add(R)
        R = New Rule("MDX Document", False, -1, False)
        R.Add(New MDXDocumentExpression(True))
        Rules.Add(R)

        R = New Rule(" ", True, -1, False)
        R.Add(New SpaceExpression(CStr(True)))
        Rules.Add(R)

    End Sub
    Public ReadOnly Property Parameters() As Parameters
        Get
            Return mvarParameters
        End Get
    End Property
    ''' <summary>
    ''' A bare parameter token opens a new declaration. The declaration is created, attached to this
    ''' document, added to its arguments and made current, and the token is then handed to it as its
    ''' first argument. Every other token follows the base routing.
    ''' </summary>
    Friend Overrides Sub OnArgument(ByVal Argument As Expression)
        If TypeOf Argument Is ParameterExpression Then
            Dim P As New ParameterDeclaration(False)
            P.ParentExpression = Me
            Arguments.Add(P)
            CurrentArgument = P
            P.OnArgument(Argument)
        Else
            MyBase.OnArgument(Argument)
        End If
    End Sub

    ''' <summary>
    ''' Each stage runs only if Canceled is still false when it is reached, so a cancelled load
    ''' stops quietly with whatever has been collected so far. Failures are reported as messages,
    ''' not raised.
    ''' </summary>
    Public Overrides Sub Load(ByVal MDX As String)

        Try
            If Canceled Then Exit Sub
            Me.GetArguments(1, MDX)
            If Canceled Then Exit Sub
            Me.DocumentRuleSet.ConvertOperators2Functions()
            If Canceled Then Exit Sub
            If Canceled Then Exit Sub
            ' Round-trip check: if the text rebuilt from the parsed tree differs from the input,
            ' part of the input was not taken up by the parse.
            If Me.Expression <> MDX Then
                Me.DocumentRuleSet.Messages.Add(New ErrorParsingExpression("MDX"))
            End If

            If Me.DocumentRuleSet.Errors.Count = 0 Then
                ' Entries still on the stack are openings that were never closed. Mid is 1-based,
                ' so Start + 1 shows up to 100 characters from the opening itself; for a Start of
                ' 10, the snippet begins at the 11th character.
                For Each E As StackEntry In Me.DocumentRuleSet.Stack
                    If Canceled Then Exit Sub
                    Me.DocumentRuleSet.Messages.Add(New ErrorUnclosedSequence("bracket", E.StartTag, E.Argument.Start, Mid(MDX, E.Argument.Start + 1, 100) & "...", E.Argument))
                Next
            End If


            ' Rule checking runs only on a tree that parsed without errors. This is what fills
            ' mvarParameters and mvarDocument through OnRuleOk.
            If Me.DocumentRuleSet.Errors.Count = 0 Then
                Me.CheckRules()
            End If

            Dim result As Boolean
            Dim Dictionary As New Dictionary(Of String, String)
            ' Each parameter starts a fresh chain holding only its own name. If a's default refers
            ' to b and b's default refers to a, the walk from a meets a again and reports an
            ' infinite loop for parameter a.
            For Each ParameterName As String In mvarParameters.Keys
                result = True
                Dim P As ParameterDeclaration = mvarParameters.Item(ParameterName)
                Dictionary.Clear()
                Dictionary.Add(ParameterName, ParameterName)
                result = m_ParametersCheckFor(Dictionary, P.DefaultValue)
                If Not result Then
                    Me.DocumentRuleSet.Messages.Add(New ErrorInfiniteLoop("parameter " & ParameterName))
                End If
            Next
        Catch ex As Exception
            Me.DocumentRuleSet.Messages.Add(New ErrorException(ex))
        End Try
    End Sub
    ''' <summary>
    ''' Depth-first walk of an expression tree. Dictionary holds the chain of parameter names being
    ''' expanded at that moment. Meeting a name already in the chain means a cycle and returns False
    ''' at once. A declared parameter is pushed, and its default value is searched before the walk
    ''' goes on into the current node's own arguments.
    ''' </summary>
    Private Function m_ParametersCheckFor(ByVal Dictionary As Dictionary(Of String, String), _
                                          ByVal Expression As Expression) As Boolean
        If TypeOf Expression Is ParameterExpression Then
            If Dictionary.ContainsKey(Expression.Expression.ToLower) Then
                Return False
            Else
                If mvarParameters.Contains(Expression.Expression.ToLower) Then
                    Dictionary.Add(Expression.Expression.ToLower, Expression.Expression.ToLower)
                    If Not m_ParametersCheckFor(Dictionary, mvarParameters.Item(Expression.Expression.ToLower).DefaultValue) Then
                        Return False
                    End If
                    ' The name is popped after its default is searched, so two separate references
                    ' to the same parameter are not mistaken for a cycle.
                    Dictionary.Remove(Expression.Expression.ToLower)
                End If
            End If
        End If
        If TypeOf Expression Is ExpressionWithArguments Then
            For Each E As Expression In DirectCast(Expression, ExpressionWithArguments).Arguments
                Dim result As Boolean = m_ParametersCheckFor(Dictionary, E)
                If Not result Then Return result
            Next
        End If
        Return True
    End Function
    Public ReadOnly Property Document() As MDXDocumentExpression
        Get
            Return mvarDocument
        End Get
    End Property

    Friend Overrides Function OnRuleOk(ByVal RuleIndex As Integer, ByVal Expression As Expression) As Boolean
        ' The case numbers match the order of the Rules.Add calls in the constructor: 2 is
        ' Parameter, and 1 and 5 are the two MDX Document rules.
        Select Case RuleIndex
            Case 2
                ' The first ParameterExpression among the declaration's arguments is taken as its
                ' name. A declaration without one is not recorded.
                Dim PD As ParameterExpression = Nothing
                For Each E As Expression In DirectCast(Expression, ParameterDeclaration).Arguments
                    If TypeOf E Is ParameterExpression Then
                        PD = E
                        Exit For
                    End If
                Next
                If Not PD Is Nothing Then
                    If mvarParameters.Contains(PD.Expression) Then
                        Me.DocumentRuleSet.Messages.Add(New ErrorDuplicateName("Parameter", PD.Expression, Expression.Start, Expression))
                    Else
                        mvarParameters.Add(Expression)
                    End If
                End If
            ' Either MDX Document rule stores the matched document, so the last one accepted is
            ' the one kept.
            Case 1, 5
                mvarDocument = Expression
        End Select
        Return MyBase.OnRuleOk(RuleIndex, Expression)
    End Function
    ''' <summary>
    ''' Works on a copy, so mvarDocument keeps its parameter references. The walk follows
    ''' NextExpression from the root until it reaches Nothing.
    ''' </summary>
    Public ReadOnly Property CompiledDocument() As MDXDocumentExpression
        Get
            Dim R As MDXDocumentExpression = mvarDocument.Copy
            Dim D As MDXDocumentExpression = R.Copy

            Dim E As Expression = D
            Do Until E Is Nothing
                If TypeOf E Is ParameterExpression Then
                    If mvarParameters.Contains(E.Expression.ToLower) Then
                        Dim P As Expression = mvarParameters(E.Expression).ValueExpression.Copy
                        Dim PE As Expression = E.ParentExpression
                        ' The reference is swapped in place at its own index in the parent's
                        ' arguments, and the copied value is then pointed at that parent.
                        E.ParentExpression.Arguments(E.Index) = P
                        P.ParentExpression = PE
                        ' The walk carries on from the inserted value, so a value that is itself a
                        ' parameter reference is resolved in turn.
                        E = P
                    Else
                        Me.DocumentRuleSet.Messages.Add(New ErrorInvalidExpression(E.Expression, E.Start, "hellou", E))
                        E = E.NextExpression
                    End If
                Else
                    E = E.NextExpression
                End If
            Loop

            Return D
        End Get
    End Property
End Class
