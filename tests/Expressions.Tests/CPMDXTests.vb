' Checks how parameter-prefixed MDX text is parsed. Load feeds a string to a fresh CPMDX, and the
' tests read its parameter table, its parsed document tree, its compiled text and the errors its
' rule set collected. The prefix is cp_mdx, then comma-separated declarations of the form @name as
' Type = value, then as and the query. Parameter lookups ignore case, and compiled output
' substitutes values without touching the parsed document. Parameters that refer to each other are
' reported as loops, while a repeated reference is not.
Imports GarroTix.CP3.Expressions
Imports Xunit

Public Class CPMDXTests

    Private Const Query As String = "SELECT {[Measures].[Sales]} ON COLUMNS, [Time].[Year].Members ON ROWS FROM [Sales] WHERE (@Y2)"

    Private Shared Function Load(Text As String) As CPMDX
        Dim Document As New CPMDX
        Document.Load(Text)
        Return Document
    End Function

    <Fact>
    Public Sub ParametersAndDocumentAreParsedIntoTheirParts()
        Dim Document = Load("cp_mdx @Year as Integer = 2004, @Y2 as Integer = @Year as " & Query)

        Assert.Equal(0, Document.DocumentRuleSet.Errors.Count)
        Assert.Equal(2, Document.Parameters.Count)
        ' The key is written in upper case here and in lower case in later lookups, while Name
        ' keeps the case it was declared with.
        Dim Year = Document.Parameters("@YEAR")
        Assert.Equal("@Year", Year.Name.Expression)
        Assert.Equal("Integer", Year.Type.Expression)
        Assert.Equal("2004", Year.Value)
        ' A default that names another parameter is kept as a parameter expression, not as a
        ' literal value.
        Assert.IsType(Of ParameterExpression)(Document.Parameters("@y2").DefaultValue)

        Dim Mdx = Document.Document
        Assert.Equal(Query, Mdx.Expression)
        Assert.Equal(MDXDocumentExpression.TypeEnum.Select, Mdx.DocumentType)
        Dim Axes = Mdx.SelectExpression.Axes
        Assert.Equal(2, Axes.Count)
        Assert.Equal("Columns", Axes(0).AxisName)
        Assert.Equal("Rows", Axes(1).AxisName)
        Assert.IsType(Of SetFunctionExpression)(Axes(0).AxisExpression)
        Assert.Equal("[Sales]", Mdx.FromExpression.ContextExpression.Expression)
        Assert.Equal("(@Y2)", Mdx.WhereExpression.SlicerSpecification.Expression)
    End Sub

    <Fact>
    Public Sub CompiledDocumentReplacesParametersByTheirValues()
        Dim Document = Load("cp_mdx @Year as Integer = 2004, @Y2 as Integer = @Year as " & Query)
        Document.Parameters("@year").Value = "2005"

        ' @Y2 resolves through @Year to the new value 2005; only the compiled copy shows it, and
        ' the parsed document keeps its original text.
        Assert.Equal(Query.Replace("@Y2", "2005"), Document.CompiledDocument.Expression)
        Assert.Equal(Query, Document.Document.Expression)
    End Sub

    <Fact>
    Public Sub ErrorsAreReportedAsParserErrors()
        Dim Unclosed = Load("SELECT {[Measures].[Sales] ON COLUMNS FROM [Sales]")
        Dim Message = Assert.Single(Unclosed.DocumentRuleSet.Errors)
        Assert.IsType(Of ErrorUnclosedSequence)(Message)
        Assert.Equal("Unclosed bracket {", Message.Message)

        Dim Looping = Load("cp_mdx @A as Integer = @B, @B as Integer = @A as " & Query)
        ' Each of the two parameters reaches itself through the other, which gives one loop error
        ' per parameter.
        Assert.Equal(2, Looping.DocumentRuleSet.Errors.Count)
        Assert.All(Looping.DocumentRuleSet.Errors, Sub(E) Assert.IsType(Of ErrorInfiniteLoop)(E))
    End Sub

    <Fact>
    Public Sub AMessageReplacesEachPlaceholderOfItsText()
        ' %i without a number becomes "", and so does a placeholder right after a replaced one.
        Assert.Equal("Infinite loop detected: a mod tem", New ErrorInfiniteLoop("a mod %item").Message)
        Assert.Equal("Rows , ", New ErrorException(New Exception("Rows %s%s, %s")).Message)
    End Sub

    <Fact>
    Public Sub AParameterReferencedTwiceIsNoLoop()
        Dim Document = Load("cp_mdx @Year as Integer = 2004, @Y2 as Integer = @Year + @Year as " & Query)

        Assert.Empty(Document.DocumentRuleSet.Errors)
    End Sub

    <Fact>
    Public Sub ACommentMayEndTheText()
        ' A trailing REM comment is accepted in either case, even with nothing after the keyword.
        Assert.Empty(Load(Query & " REM last year").DocumentRuleSet.Errors)
        Assert.Empty(Load(Query & " rem").DocumentRuleSet.Errors)
    End Sub

    <Fact>
    Public Sub TheAxesCanBeWalkedTwice()
        Dim Axes = Load(Query).Document.SelectExpression.Axes

        ' Walking the axes twice shows the collection can be enumerated again, not just once.
        For Each Walk In {1, 2}
            Assert.Equal({"Columns", "Rows"}, Axes.Select(Function(A) DirectCast(A, AxisExpression).AxisName))
        Next
    End Sub

    <Fact>
    Public Sub ReadingTheSlicersFirstFunctionKeepsTheSlicerInItsClause()
        Dim Where = Load("SELECT {[Measures].[Sales]} ON COLUMNS FROM [Sales] WHERE [Time].[2004]").Document.WhereExpression

        ' The bare member of the slicer comes back wrapped in parentheses, and reading
        ' FirstFunction must leave the slicer parented to its WHERE clause.
        Assert.Equal("([Time].[2004])", Where.FirstFunction.Expression)
        Assert.Same(Where, Where.SlicerSpecification.ParentExpression)
    End Sub

End Class
