''' <summary>
''' Sets up the lexical rules for math expressions: quoted and bracketed names, comments, grouping
''' sequences and operators rewritten as named functions. Each sequence has a start tag, an end tag
''' and a nesting behaviour, where the quoted and bracketed names raise an error on nesting while
''' parentheses, braces and block comments stack. Prepare runs last, after every declaration is
''' registered.
''' </summary>
Public Class MathDocumentRuleSet
    Inherits DocumentRuleSet
    Public Sub New()
        SequenceDeclarations.Add(New SequenceDeclaration("""", """", SequenceDeclaration.NestingBehaviourEnum.RaiseError), """")
        SequenceDeclarations.Add(New SequenceDeclaration("[", "]", SequenceDeclaration.NestingBehaviourEnum.RaiseError), "[")
        SequenceDeclarations.Add(New SequenceDeclaration("'", "'", SequenceDeclaration.NestingBehaviourEnum.CommitAll), "'")
        SequenceDeclarations.Add(New SequenceDeclaration("/*", "*/", SequenceDeclaration.NestingBehaviourEnum.Stack), "/*")
        ' Line comments opened by "--", "//" or REM end at a line feed.
        SequenceDeclarations.Add(New SequenceDeclaration("--", vbLf, SequenceDeclaration.NestingBehaviourEnum.CommitAll), "--")
        SequenceDeclarations.Add(New SequenceDeclaration("//", vbLf, SequenceDeclaration.NestingBehaviourEnum.CommitAll), "//")
        SequenceDeclarations.Add(New SequenceDeclaration("(", ")", SequenceDeclaration.NestingBehaviourEnum.Stack), "(")
        SequenceDeclarations.Add(New SequenceDeclaration("{", "}", SequenceDeclaration.NestingBehaviourEnum.Stack), "}")
        SequenceDeclarations.Add(New SequenceDeclaration("REM", vbLf, SequenceDeclaration.NestingBehaviourEnum.CommitAll), "REM")

        Operators2Functions.Add(New Operator2Function("^", "Exponent", False), "^")
        Operators2Functions.Add(New Operator2Function("*", "Multiply", False), "*")
        Operators2Functions.Add(New Operator2Function("/", "Division", False), "/")
        ' A colon is a second spelling of division and maps to the same Division function as "/".
        Operators2Functions.Add(New Operator2Function(":", "Division", False), ":")
        Operators2Functions.Add(New Operator2Function("+", "Addition", False), "+")
        Operators2Functions.Add(New Operator2Function("-", "Subtraction", False), "-")

        ' Called after every sequence and operator has been added, so it sees the complete set.
        Me.Prepare()
    End Sub
End Class
