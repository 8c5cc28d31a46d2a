''' <summary>
''' Defines the SQL parsing rules: delimited sequences for quoted names, string literals, comments
''' and brackets, the clause keywords, and mappings from set operators to function names. The
''' constructor fills these tables, and a keyword found while parsing is passed on as a plain
''' Expression argument.
''' </summary>
Public Class SQLDocumentRuleSet
    Inherits DocumentRuleSet
    Public Sub New()

        SequenceDeclarations.Add(New SequenceDeclaration("""", """", SequenceDeclaration.NestingBehaviourEnum.RaiseError), """")

        SequenceDeclarations.Add(New SequenceDeclaration("[", "]", SequenceDeclaration.NestingBehaviourEnum.RaiseError), "[")

        SequenceDeclarations.Add(New SequenceDeclaration("'", "'", SequenceDeclaration.NestingBehaviourEnum.CommitAll), "'")

        SequenceDeclarations.Add(New SequenceDeclaration("/*", "*/", SequenceDeclaration.NestingBehaviourEnum.Stack), "/*")
        ' Line comments end at a line feed (Chr(10)), so a carriage return before it stays inside
        ' the comment text.
        SequenceDeclarations.Add(New SequenceDeclaration("--", Chr(10), SequenceDeclaration.NestingBehaviourEnum.CommitAll), "--")
        SequenceDeclarations.Add(New SequenceDeclaration("//", Chr(10), SequenceDeclaration.NestingBehaviourEnum.CommitAll), "//")

        SequenceDeclarations.Add(New SequenceDeclaration("(", ")", SequenceDeclaration.NestingBehaviourEnum.Stack), "(")

        SequenceDeclarations.Add(New SequenceDeclaration("{", "}", SequenceDeclaration.NestingBehaviourEnum.Stack), "}")

        SequenceDeclarations.Add(New SequenceDeclaration("REM", Chr(10), SequenceDeclaration.NestingBehaviourEnum.Stack), "REM")

        KeywordDeclarations.Add(New KeywordDeclaration("as"), "as")
        KeywordDeclarations.Add(New KeywordDeclaration("calculate"), "calculate")
        KeywordDeclarations.Add(New KeywordDeclaration("top"), "top")
        KeywordDeclarations.Add(New KeywordDeclaration("select"), "select")
        KeywordDeclarations.Add(New KeywordDeclaration("from"), "from")
        KeywordDeclarations.Add(New KeywordDeclaration("where"), "where")
        KeywordDeclarations.Add(New KeywordDeclaration("group by"), "group by")
        KeywordDeclarations.Add(New KeywordDeclaration("order by"), "order by")
        KeywordDeclarations.Add(New KeywordDeclaration("having"), "having")
        KeywordDeclarations.Add(New KeywordDeclaration("rem"), "rem")

        ' Each operator symbol maps to the function named beside it, so + becomes union when
        ' ConvertOperators2Functions runs.
        Operators2Functions.Add(New Operator2Function("*", "crossjoin", False), "*")
        Operators2Functions.Add(New Operator2Function("+", "union", False), "+")
        Operators2Functions.Add(New Operator2Function("-", "except", False), "-")
        Operators2Functions.Add(New Operator2Function(":", "range", False), ":")

        ' Prepare is called only after every sequence, keyword and operator has been added, so it
        ' sees the complete tables.
        Prepare()

    End Sub

    Public Overrides Function HandleKeywordArgument(ByVal Argument As ExpressionWithArguments, ByVal Keyword As String, ByVal Expression As String, ByVal CharIndex As Integer) As Integer

        ' The keyword text becomes an argument of its own. CharIndex is returned as received, so
        ' the parse position does not move past the keyword.
        Argument.OnArgument(New Expression(Keyword))

        Return CharIndex

    End Function

End Class
