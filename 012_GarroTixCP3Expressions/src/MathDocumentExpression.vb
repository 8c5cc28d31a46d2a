''' <summary>
''' Parses a math expression with the math rule set, checks rules, then converts operators into
''' function calls.
''' </summary>
Public Class MathDocumentExpression
    Inherits ExpressionWithArguments
    Public Sub New()
        MyBase.New(New MathDocumentRuleSet)
    End Sub
    Public Sub LoadExpression(ByVal Expression As String)
        Me.GetArguments(1, Expression)
        Me.CheckRules()
        Me.DocumentRuleSet.ConvertOperators2Functions()
    End Sub
End Class
