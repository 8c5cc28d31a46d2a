''' <summary>
''' Parses text as a sequence of MDX documents under a single MDX Document rule, adding each parsed
''' argument straight to its own list. Load returns after any stage that leaves errors or is
''' cancelled. The stages are tokenising, operator conversion, the unclosed-sequence report and rule
''' checking. The round-trip comparison against the input comes last, after CheckRules.
''' </summary>
Public Class MDXDocumentsExpression : Inherits ExpressionWithArguments
    Public Sub New()
        MyBase.New(New MDXDocumentRuleSet)
        Dim R As New GarroTix.CP3.Expressions.Rule("MDX Document", True, 0, False)
        R.Add(New MDXDocumentExpression(True))
        Rules.Add(R)
    End Sub
    Public Overridable Sub Load(ByVal MDX As String)
        Try
            Me.GetArguments(1, MDX)
            If Canceled Then Exit Sub
            ' Later stages run only on error-free results, so the messages reflect the first stage
            ' that failed.
            If Me.DocumentRuleSet.Errors.Count > 0 Then Exit Sub

            Me.DocumentRuleSet.ConvertOperators2Functions()
            If Canceled Then Exit Sub
            If Me.DocumentRuleSet.Errors.Count > 0 Then Exit Sub
            Dim Type As String
            For Each E As StackEntry In Me.DocumentRuleSet.Stack
                If Canceled Then Exit Sub
                ' An opening single quote is reported as an unclosed quoted sequence; any other
                ' opening is reported as a bracket.
                If E.StartTag = "'" Then Type = "Quoted" Else Type = "Bracket"
                Me.DocumentRuleSet.Messages.Add(New ErrorUnclosedSequence(Type, E.StartTag, E.Argument.Start, Mid(MDX, E.Argument.Start + 1, 100) & "...", E.Argument))
            Next
            If Canceled Then Exit Sub
            If Me.DocumentRuleSet.Errors.Count > 0 Then Exit Sub

            Me.CheckRules()
            If Me.Expression <> MDX Then
                Me.DocumentRuleSet.Messages.Add(New ErrorParsingExpression("MDX"))
            End If
        Catch ex As Exception
            Me.DocumentRuleSet.Messages.Add(New ErrorException(ex))
        End Try
    End Sub

    ''' <summary>
    ''' Every argument is appended here directly, with no base routing and no current-argument
    ''' tracking.
    ''' </summary>
    Friend Overrides Sub OnArgument(ByVal Argument As Expression)
        Me.Arguments.Add(Argument)
    End Sub


End Class
