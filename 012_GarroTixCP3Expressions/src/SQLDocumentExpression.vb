' Builds an expression from SQL text using an SQLDocumentRuleSet, then has the rule set convert
' operators into functions.
Imports System

Public Class SQLDocumentExpression
    Inherits ExpressionWithArguments

    Public Sub New()

        MyBase.New(New SQLDocumentRuleSet)

    End Sub

    Public Sub LoadSQL(ByVal SQL As String)

        MyBase.GetArguments(1, SQL)
        DocumentRuleSet.ConvertOperators2Functions()

    End Sub


End Class
