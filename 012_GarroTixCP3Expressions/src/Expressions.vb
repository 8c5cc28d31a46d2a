''' <summary>
''' Builds the grammar objects for the clauses of an MDX statement: query axes, FROM, WHERE,
''' dimension and cell properties, CASE, DRILLTHROUGH, USE LIBRARY, AS aliases, CREATE with cube
''' definitions, and small measure, dimension, level and member definitions. Each constructor fills
''' Rules with ordered Rule objects, and each rule lists the candidate expression types for that
''' position. The OnRuleOk overrides receive the index of a matched rule and keep the matched
''' expression in a field, which read-only properties then expose. The OnArgument overrides route
''' each child expression by setting CurrentArgument, and often hand a token such as "on",
''' "properties", "end" or a delimiter back to ParentExpression when an enclosing clause owns it.
''' Constructors that take a declaration-only flag build no rules, so a class can list itself as a
''' candidate without recursing forever.
''' </summary>
Public Class AxisExpression
    Inherits KeywordArgumentsExpression
    ''' <summary>
    ''' Set when rule 0 matches. A non-Nothing value is what makes IsNonEmpty true.
    ''' </summary>
    Private mvarNonEmptyExpression As KeywordArgumentsExpression
    ''' <summary>
    ''' Holds the set or member expression that rule 1 matched, which is the axis body.
    ''' </summary>
    Private mvarAxisExpression As Expression
    ''' <summary>
    ''' Starts as an empty instance, so DimensionProperties is not Nothing even when no properties
    ''' clause matched. Rule 2 replaces it.
    ''' </summary>
    Private mvarDimensionProperties As New DimensionPropertiesExpression
    ''' <summary>
    ''' Holds the axis name that rule 4 matched. It is Nothing until then, and GetAxisIndex turns
    ''' that into -1.
    ''' </summary>
    Private mvarAxisName As Expression
    ''' <summary>
    ''' The rules run in this order: optional NON EMPTY, axis body, optional DIMENSION PROPERTIES,
    ''' ON, axis name. These positions are the RuleIndex values that OnRuleOk switches on, so
    ''' reordering the rules means renumbering the cases there.
    ''' </summary>
    Sub New()
        Dim Rule As Rule

        Rule = New Rule("Non Empty", True, -1, True)
        Rule.Add(New KeywordArgumentsExpression("non empty"))
        Rules.Add(Rule)

        Rule = New Rule("Axis expression", False, -1, True)
        Rule.Add(New FunctionExpression(True))
        Rule.Add(New SetFunctionExpression(True))
        Rule.Add(New VirtualFunctionExpression(True))
        Rule.Add(New MemberExpression(True))
        Rule.Add(New WordExpression)
        Rule.Add(New CaseExpression(True))
        Rule.Add(New AsExpression(True))
        Rule.Add(New ParameterExpression(True))
        Rules.Add(Rule)

        Rule = New Rule("Dimension Properties", True, -1, True)
        Rule.Add(New DimensionPropertiesExpression)
        Rules.Add(Rule)

        Rule = New Rule("On", False, -1, True)
        Rule.Add(New KeywordArgumentsExpression("on"))
        Rules.Add(Rule)

        Rule = New Rule("Axis Name", False, -1, False)
        Rule.Add(New FunctionExpression(True))
        Rule.Add(New KeywordArgumentsExpression("columns"))
        Rule.Add(New KeywordArgumentsExpression("rows"))
        Rule.Add(New KeywordArgumentsExpression("paragraphs"))
        Rule.Add(New KeywordArgumentsExpression("sections"))
        Rule.Add(New KeywordArgumentsExpression("pages"))
        Rule.Add(New KeywordArgumentsExpression("chapters"))
        ' Bare numbers from 0 to 99 are accepted as axis names, as in "ON 1". This is the same
        ' range that GetAxisIndex accepts.
        For dimension As Integer = 0 To 99
            Rule.Add(New WordExpression(dimension.ToString))
        Next
        Rules.Add(Rule)
    End Sub
    Friend Overrides Sub OnArgument(ByVal Argument As Expression)
        ' A delimiter ends this axis. Both the comma and a fresh AxisExpression go to the parent,
        ' not to this axis, and parsing continues in the new axis. So "{a} ON 0, {b} ON 1" yields
        ' two sibling axes with the comma between them.
        If TypeOf Argument Is DelimiterExpression Then
            Dim nextAxis As New AxisExpression
            ParentExpression.Arguments.Add(Argument)
            ParentExpression.Arguments.Add(nextAxis)
            CurrentArgument = nextAxis
        ElseIf TypeOf Argument Is DimensionPropertiesExpression Then
            ' The properties expression is attached under the current argument and then becomes
            ' current, so the property names that follow collect inside it. Its own OnArgument
            ' hands "on" back up.
            CurrentArgument.Arguments.Add(Argument)
            CurrentArgument = Argument
        ElseIf Argument.Expression.ToLower() = "properties" Then
            'Tempfix for where{} axis(N) properties ...
            Dim propertiesExpression As New DimensionPropertiesExpression
            ' The "properties" word becomes the first child of the new list. That list becomes
            ' current, so later names land in it until "on" returns control here.
            Arguments.Add(propertiesExpression)
            propertiesExpression.Arguments.Add(Argument)
            CurrentArgument = propertiesExpression
        Else
            Arguments.Add(Argument)
        End If
    End Sub
    Friend Overrides Function OnRuleOk(ByVal RuleIndex As Integer, ByVal Expression As Expression) As Boolean
        Select Case RuleIndex
            Case 0
                ' NON EMPTY inside a subselect document adds an error message to DocumentRuleSet.
                ' The expression is still recorded, so IsNonEmpty stays true.
                Dim document As MDXDocumentExpression = FindDocument()
                If Not document Is Nothing Then
                    If document.IsSubselect Then
                        DocumentRuleSet.Messages.Add(New ErrorInvalidExpression(Expression.Expression, "Axis Expression", Expression.Start, "select", Expression))
                    End If
                End If
                mvarNonEmptyExpression = Expression
            Case 1
                mvarAxisExpression = Expression
            Case 2
                mvarDimensionProperties = Expression
            Case 3
                'On
            Case 4
                mvarAxisName = Expression
        End Select
        ' The base result is returned, so whatever the base does on a match still runs for every
        ' rule index.
        Return MyBase.OnRuleOk(RuleIndex, Expression)
    End Function

    Public ReadOnly Property IsNonEmpty() As Boolean
        Get
            Return Not mvarNonEmptyExpression Is Nothing
        End Get
    End Property
    Public ReadOnly Property NonEmptyExpression() As KeywordArgumentsExpression
        Get
            Return mvarNonEmptyExpression
        End Get
    End Property
    Public ReadOnly Property AxisExpression() As Expression
        Get
            Return mvarAxisExpression
        End Get
    End Property
    Public ReadOnly Property AxisNameExpression() As Expression
        Get
            Return mvarAxisName
        End Get
    End Property
    ''' <summary>
    ''' Maps the index from GetAxisIndex to a display name. For example, "1", "rows" or "axis(1)"
    ''' gives "Rows", "7" gives "Axis7", and an unresolved name gives "Axis-1".
    ''' </summary>
    Public ReadOnly Property AxisName() As String
        Get
            Dim axisNumber As Integer = GetAxisIndex(mvarAxisName)
            Select Case axisNumber
                Case 0
                    Return "Columns"
                Case 1
                    Return "Rows"
                Case 2
                    Return "Pages"
                Case 3
                    Return "Sections"
                Case 4
                    Return "Chapters"
                Case Else
                    Return "Axis" & axisNumber.ToString
            End Select
        End Get
    End Property
    ''' <summary>
    ''' Only arguments before the first "on" are scanned. A FunctionExpression found there is
    ''' returned as is. Otherwise the last word or member seen is wrapped in a new bracketed
    ''' FunctionExpression, and the original argument list is not changed.
    ''' </summary>
    Public ReadOnly Property FirstFunction() As FunctionExpression
        Get
            Dim index As Expression = Nothing
            For Each Arg As Expression In Me.Arguments
                If TypeOf Arg Is FunctionExpression Then
                    Return Arg
                ElseIf TypeOf Arg Is WordExpression Then
                    index = Arg
                ElseIf TypeOf Arg Is MemberExpression Then
                    index = Arg
                End If
                ' The match with "on" is exact, so only the lowercase text stops the scan. Word or
                ' member arguments after "on" are not considered.
                If TypeOf Arg Is KeywordExpression Or TypeOf Arg Is KeywordArgumentsExpression Then
                    If Arg.Expression = "on" Then
                        Exit For
                    End If
                End If
            Next
            ' With no word or member before "on", an empty WordExpression is wrapped instead, so
            ' the property never returns Nothing.
            If index Is Nothing Then index = New WordExpression()
            Dim CrossJoin As New WordExpression("crossjoin")
            Dim Function1 As New FunctionExpression()

            ' The new function's arguments are "(", the chosen expression, and ")". No function
            ' name is set on it.
            Function1.Arguments.Add(New BracketExpression("("))
            Dim ParentExpressionTmp As ExpressionWithArguments
            ' Adding index to Function1 may change its ParentExpression. Saving it first and
            ' restoring it afterwards keeps index linked to this axis in the tree.
            ParentExpressionTmp = index.ParentExpression
            Function1.Arguments.Add(index)
            index.ParentExpression = ParentExpressionTmp
            Function1.Arguments.Add(New BracketExpression(")"))
            Return Function1
        End Get
    End Property
    Public ReadOnly Property AxisIndex() As Integer
        Get
            Return GetAxisIndex(mvarAxisName)
        End Get
    End Property
    ''' <summary>
    ''' Resolves three forms: axis(n), a bare number, and a named axis. For example, "axis(3)" gives
    ''' 3, "pages" gives 2, and "100" or "axis(-1)" gives -1. Any exception also gives -1, such as a
    ''' Nothing name or an axis() call with no first argument.
    ''' </summary>
    Friend Shared Function GetAxisIndex(ByVal AxisName As Expression) As Integer
        Try
            If TypeOf AxisName Is FunctionExpression Then
                If CType(AxisName, FunctionExpression).FunctionName.ToLower = "axis" Then
                    Dim argument As Expression = CType(AxisName, FunctionExpression).FunctionArguments(0)
                    If IsNumeric(argument.Expression) Then
                        ' CInt rounds a numeric string before the range check, so "1.6" is read as
                        ' axis 2.
                        If CInt(argument.Expression) < 0 Or CInt(argument.Expression) > 99 Then Return -1
                        Return CInt(argument.Expression)
                    End If
                End If
                Return -1
            ElseIf IsNumeric(AxisName.Expression) Then
                If CInt(AxisName.Expression) < 0 Or CInt(AxisName.Expression) > 99 Then Return -1
                Return CInt(AxisName.Expression)
            Else
                ' The names are compared in lowercase: columns 0, rows 1, pages 2, sections 3,
                ' chapters 4. Any other word gives -1.
                Select Case AxisName.Expression.ToLower
                    Case "columns" : Return 0
                    Case "rows" : Return 1
                    Case "pages" : Return 2
                    Case "sections" : Return 3
                    Case "chapters" : Return 4
                    Case Else : Return -1
                End Select
            End If
        Catch oException As Exception
            Return -1
        End Try
    End Function
    Public ReadOnly Property DimensionProperties() As DimensionPropertiesExpression
        Get
            Return mvarDimensionProperties
        End Get
    End Property
End Class

''' <summary>
''' The rules run: optional DIMENSION, PROPERTIES in any of three token forms, then property items,
''' then a comma rule. The comma rule carries 2, which is the position of the property rule. The
''' first rule carries 1, the position of the PROPERTIES rule.
''' </summary>
Public Class DimensionPropertiesExpression
    Inherits KeywordArgumentsExpression
    Sub New()
        Dim Rule As Rule

        Rule = New Rule("Dimension Properties Keyword", True, 1, True)
        Rule.Add(New KeywordExpression("dimension"))
        Rules.Add(Rule)
        Rule = New Rule("Dimension Properties Keyword", True, 2, True)
        Rule.Add(New WordExpression("properties"))
        Rule.Add(New KeywordExpression("properties"))
        Rule.Add(New KeywordArgumentsExpression("properties"))
        Rules.Add(Rule)
        Rule = New Rule("Dimension Property", True, -1, False)
        Rule.Add(New MemberExpression)
        Rule.Add(New WordExpression)
        Rule.Add(New KeywordExpression)
        Rule.Add(New KeywordArgumentsExpression)
        Rules.Add(Rule)

        Rule = New Rule(",", True, 2, True)
        Rule.Add(New DelimiterExpression(","))
        Rules.Add(Rule)
    End Sub
    Public ReadOnly Property Properties() As GList
        Get
            ' A new GList is built on each read, from this expression and the MemberExpression
            ' type.
            Return New GList(Me, New MemberExpression(True).GetType())
        End Get
    End Property
    Friend Overrides Sub OnArgument(ByVal Argument As Expression)
        ' "on" (any case) ends the properties list. Control goes back to the enclosing axis, and
        ' that axis then handles "on" as its own argument.
        If Argument.Expression.ToLower() = "on" Then
            CurrentArgument = ParentExpression
            ParentExpression.OnArgument(Argument)
        Else
            MyBase.OnArgument(Argument)
        End If
    End Sub
End Class

''' <summary>
''' The rules are the FROM keyword, then the cube or subcube as a word, a function or a parameter.
''' Rule 1 records that expression.
''' </summary>
Public Class FromExpression
    Inherits KeywordArgumentsExpression
    Private mvarContextExpression As Expression
    Sub New()
        Dim Rule As Rule

        Rule = New Rule("From keyword", False, -1, True)
        Rule.Add(New KeywordExpression("from"))
        Rules.Add(Rule)

        Rule = New Rule("Cube/Subcube", False, -1, False)
        Rule.Add(New WordExpression)
        Rule.Add(New FunctionExpression)
        Rule.Add(New ParameterExpression(True))
        Rules.Add(Rule)
    End Sub
    Friend Overrides Function OnRuleOk(ByVal RuleIndex As Integer, ByVal Expression As Expression) As Boolean
        Select Case RuleIndex
            Case 1 : mvarContextExpression = Expression
        End Select
        ' Returns True without calling the base, and only rule 1 stores anything.
        Return True
    End Function
    Public ReadOnly Property ContextExpression() As Expression
        Get
            Return mvarContextExpression
        End Get
    End Property
    Friend Overrides Sub OnArgument(ByVal Argument As Expression)
        ' A following MDXDocumentExpression, or a "properties" word in any case, does not belong
        ' to FROM. It is forwarded to the parent, which becomes current.
        If TypeOf Argument Is MDXDocumentExpression Then
            CurrentArgument = ParentExpression
            ParentExpression.OnArgument(Argument)
        ElseIf TypeOf Argument Is WordExpression Then
            If Argument.Expression.ToLower() = "properties" Then
                CurrentArgument = ParentExpression
                ParentExpression.OnArgument(Argument)
            Else
                MyBase.OnArgument(Argument)
            End If
        Else
            MyBase.OnArgument(Argument)
        End If
    End Sub

End Class


''' <summary>
''' The rules are an optional WHERE keyword, then the slicer expression. Rule 1 records the slicer,
''' and FirstFunction extracts a function from the arguments.
''' </summary>
Public Class WhereExpression
    Inherits KeywordArgumentsExpression
    ''' <summary>
    ''' Starts as a placeholder Expression, so SlicerSpecification is not Nothing before rule 1
    ''' matches.
    ''' </summary>
    Private mvarSlicerSpecification As New Expression("")
    Sub New()
        Dim Rule As Rule

        Rule = New Rule("Where keyword", True, 1, True)
        Rule.Add(New KeywordExpression("where"))
        Rules.Add(Rule)

        Rule = New Rule("Where expression", True, -1, False)
        Rule.Add(New WordExpression)
        Rule.Add(New MemberExpression)
        Rule.Add(New FunctionExpression)
        Rule.Add(New VirtualFunctionExpression(True))
        Rule.Add(New CaseExpression(True))
        Rule.Add(New ParameterExpression(True))
        Rules.Add(Rule)
    End Sub

    Friend Overrides Function OnRuleOk(ByVal RuleIndex As Integer, ByVal Expression As Expression) As Boolean
        Select Case RuleIndex
            Case 1 : mvarSlicerSpecification = Expression
        End Select
        ' Returns True without calling the base, unlike AxisExpression.OnRuleOk.
        Return True
    End Function

    Public ReadOnly Property SlicerSpecification() As Expression
        Get
            Return mvarSlicerSpecification
        End Get
    End Property
    ''' <summary>
    ''' Same search as the axis version: the first function before "on", or else the last word
    ''' or member wrapped in brackets. Here too the wrapped argument's parent is restored after
    ''' the add.
    ''' </summary>
    Public ReadOnly Property FirstFunction() As FunctionExpression
        Get
            Dim index As Expression = Nothing
            For Each Arg As Expression In Me.Arguments
                If TypeOf Arg Is FunctionExpression Then
                    Return Arg
                ElseIf TypeOf Arg Is WordExpression Then
                    index = Arg
                ElseIf TypeOf Arg Is MemberExpression Then
                    index = Arg
                End If
                If TypeOf Arg Is KeywordExpression Or TypeOf Arg Is KeywordArgumentsExpression Then
                    If Arg.Expression = "on" Then
                        Exit For
                    End If
                End If
            Next
            ' When no word or member was seen, an empty WordExpression is wrapped, so the result
            ' is never Nothing.
            If index Is Nothing Then index = New WordExpression()
            Dim CrossJoin As New WordExpression("crossjoin")
            Dim Function1 As New FunctionExpression()

            Function1.Arguments.Add(New BracketExpression("("))
            Dim ParentExpressionTmp As ExpressionWithArguments
            ParentExpressionTmp = index.ParentExpression
            Function1.Arguments.Add(index)
            index.ParentExpression = ParentExpressionTmp
            Function1.Arguments.Add(New BracketExpression(")"))
            Return Function1
        End Get
    End Property

    Friend Overrides Sub OnArgument(ByVal Argument As Expression)
        If TypeOf Argument Is WordExpression Then
            ' A "properties" word in any case closes the WHERE clause. The parent becomes current
            ' and receives the word, and AxisExpression.OnArgument has a branch for exactly this
            ' case.
            If Argument.Expression.ToLower() = "properties" Then
                CurrentArgument = ParentExpression
                ParentExpression.OnArgument(Argument)
            Else
                MyBase.OnArgument(Argument)
            End If
        Else
            MyBase.OnArgument(Argument)
        End If
    End Sub
End Class

''' <summary>
''' The rules run: CELL, PROPERTIES, property names or parameters, then a comma rule. The comma rule
''' carries 2, the position of the property rule, and the CELL rule carries 1, the position of the
''' PROPERTIES rule.
''' </summary>
Public Class CellPropertiesExpression
    Inherits KeywordArgumentsExpression
    Sub New()
        Dim Rule As Rule

        Rule = New Rule("Cell Properties Keyword", True, 1, True)
        Rule.Add(New KeywordExpression("cell"))
        Rules.Add(Rule)

        Rule = New Rule("Cell Properties Keyword", True, 2, True)
        Rule.Add(New KeywordExpression("properties"))
        Rule.Add(New KeywordArgumentsExpression("properties"))
        Rules.Add(Rule)

        Rule = New Rule("Cell Property", True, -1, False)
        Rule.Add(New WordExpression)
        Rule.Add(New ParameterExpression(True))
        Rules.Add(Rule)

        Rule = New Rule(",", True, 2, True)
        Rule.Add(New DelimiterExpression(","))
        Rules.Add(Rule)
    End Sub
    Public ReadOnly Property Properties() As GList
        Get
            ' Built fresh on each read, from this expression and the WordExpression type.
            Return New GList(Me, New WordExpression().GetType())
        End Get
    End Property
    Friend Overrides Sub OnArgument(ByVal Argument As Expression)
        ' "on" in any case is handed to the parent, which becomes current, so this list ends
        ' there.
        If Argument.Expression.ToLower() = "on" Then
            CurrentArgument = ParentExpression
            ParentExpression.OnArgument(Argument)
        Else
            MyBase.OnArgument(Argument)
        End If
    End Sub
End Class

''' <summary>
''' The rules are CASE, WHEN, condition, THEN, result, a repeatable WHEN, ELSE and END. The repeat
''' WHEN carries 2, the position of the condition rule. ELSE carries 4, the position of the result
''' rule.
''' </summary>
Public Class CaseExpression
    Inherits KeywordArgumentsExpression
    Sub New()
        Dim Rule As Rule

        Rule = New Rule("Case keyword", False, -1, False)
        Rule.Add(New KeywordExpression("case"))
        Rules.Add(Rule)

        Rule = New Rule("When keyword", False, -1, False)
        Rule.Add(New KeywordArgumentsExpression("when"))
        Rules.Add(Rule)

        Rule = New Rule("Logical expression", False, -1, False)
        Rule.Add(New FunctionExpression(True))
        Rule.Add(New VirtualFunctionExpression(True))
        Rules.Add(Rule)

        Rule = New Rule("Then keyword", False, -1, False)
        Rule.Add(New KeywordArgumentsExpression("then"))
        Rules.Add(Rule)

        Rule = New Rule("Result Expression", False, -1, False)
        Rule.Add(New WordExpression)
        Rule.Add(New MemberExpression(True))
        Rule.Add(New QuotedExpression)
        Rule.Add(New SetFunctionExpression(True))
        Rule.Add(New FunctionExpression(True))
        ' This candidate is built with the declaration-only constructor, so a nested CASE is
        ' allowed without building rules recursively.
        Rule.Add(New CaseExpression(True))
        Rule.Add(New VirtualFunctionExpression(True))
        Rules.Add(Rule)

        Rule = New Rule("When keyword", True, 2, True)
        Rule.Add(New KeywordArgumentsExpression("when"))
        Rules.Add(Rule)

        Rule = New Rule("Else keyword", True, 4, True)
        Rule.Add(New KeywordArgumentsExpression("else"))
        Rules.Add(Rule)

        Rule = New Rule("End keyword", False, -1, False)
        Rule.Add(New KeywordArgumentsExpression("end"))
        Rules.Add(Rule)

    End Sub
    ''' <summary>
    ''' Builds no rules. This is the form used as a candidate inside other rule lists.
    ''' </summary>
    Public Sub New(ByVal DeclarationOnly As Boolean)

    End Sub
    Friend Overrides Sub OnArgument(ByVal Argument As Expression)
        If TypeOf Argument Is KeywordArgumentsExpression Then
            ' END is kept as the last child of this CASE, and control returns to the parent, which
            ' closes the expression. WHEN, THEN and ELSE go through the base.
            If Argument.Expression.ToLower() = "end" Then
                Arguments.Add(Argument)
                CurrentArgument = ParentExpression
            Else
                MyBase.OnArgument(Argument)
            End If
        Else
            MyBase.OnArgument(Argument)
        End If
    End Sub
End Class

''' <summary>
''' The rules are DRILLTHROUGH, then optional MAXROWS and FIRSTROWSET each followed by a value word,
''' then the inner MDX document and an optional RETURN list. MAXROWS carries 2 and FIRSTROWSET
''' carries 4, the positions of their value rules.
''' </summary>
Public Class DrillThroughExpression
    Inherits KeywordArgumentsExpression
    Sub New()
        Dim Rule As Rule

        Rule = New Rule("DRILLTHROUGH Keyword", False, -1, False)
        Rule.Add(New KeywordExpression("drillthrough"))
        Rules.Add(Rule)

        Rule = New Rule("MAXROWS Keyword", True, 2, True)
        Rule.Add(New KeywordArgumentsExpression("maxrows"))
        Rules.Add(Rule)

        Rule = New Rule("MAXROWS Value", True, -1, False)
        Rule.Add(New WordExpression)
        Rules.Add(Rule)

        Rule = New Rule("FIRSTROWSET Keyword", True, 4, True)
        Rule.Add(New KeywordArgumentsExpression("firstrowset"))
        Rules.Add(Rule)

        Rule = New Rule("FIRSTROWSET Value", True, -1, False)
        Rule.Add(New WordExpression)
        Rules.Add(Rule)

        Rule = New Rule("MDX Document", False, -1, False)
        ' The inner query is a declaration-only document candidate, so building this grammar does
        ' not build a whole document grammar.
        Rule.Add(New MDXDocumentExpression(True))
        Rules.Add(Rule)

        Rule = New Rule("Return expression", True, -1, False)
        Rule.Add(New DrillthroughReturnExpression)
        Rules.Add(Rule)
    End Sub
    ''' <summary>
    ''' Builds no rules, for use as a candidate elsewhere.
    ''' </summary>
    Public Sub New(ByVal DeclaraionOnly As Boolean)

    End Sub
End Class

''' <summary>
''' RETURN is accepted as either token kind, followed by attributes or measures. The separator rule
''' carries 1, the position of the attribute rule, so commas link several returned items.
''' </summary>
Public Class DrillthroughReturnExpression
    Inherits KeywordArgumentsExpression
    Sub New()
        Dim Rule As Rule

        Rule = New Rule("Return", False, -1, False)
        Rule.Add(New KeywordArgumentsExpression("return"))
        Rule.Add(New KeywordExpression("return"))
        Rules.Add(Rule)

        Rule = New Rule("Attribute/measure expression", False, -1, False)
        Rule.Add(New WordExpression)
        Rule.Add(New MemberExpression(True))
        Rule.Add(New MemberFunctionExpression)
        Rule.Add(New FunctionExpression(True))
        Rules.Add(Rule)

        Rule = New Rule("Separator", True, 1, True)
        Rule.Add(New DelimiterExpression(","))
        Rules.Add(Rule)
    End Sub
End Class


Public Class UseLibraryExpression
    Inherits KeywordArgumentsExpression
    Sub New(Optional ByVal DeclarationOnly As Boolean = False)
        ' A declaration-only instance returns before any rule is created, so Rules stays empty.
        If DeclarationOnly Then Return
        Dim Rule As Rule

        Rule = New Rule("Use library keyword", False, -1, False)
        Rule.Add(New KeywordExpression("use"))
        Rules.Add(Rule)

        Rule = New Rule("Use library keyword", False, -1, False)
        Rule.Add(New KeywordExpression("library"))
        Rules.Add(Rule)

        Rule = New Rule("Library", False, -1, False)
        Rule.Add(New StringExpression)
        Rules.Add(Rule)

        ' The comma rule carries 2, the position of the library-string rule, so a comma-separated
        ' list of libraries can follow.
        Rule = New Rule(",", True, 2, True)
        Rule.Add(New DelimiterExpression(","))
        Rules.Add(Rule)
    End Sub
End Class

''' <summary>
''' The rules are a value, AS, and an alias word. A matched alias is registered with the enclosing
''' document's WITH items, and OnArgument decides when parsing leaves the alias.
''' </summary>
Public Class AsExpression
    Inherits KeywordArgumentsExpression
    ''' <summary>
    ''' Becomes True once an "as" keyword passes through OnArgument. From then on, most primary
    ''' expressions are sent out of this alias.
    ''' </summary>
    Private mvarWasAs As Boolean = False
    ''' <summary>
    ''' Builds no rules.
    ''' </summary>
    Sub New()
    End Sub
    Public Sub New(ByVal IsDeclarationOnly As Boolean)
        If Not IsDeclarationOnly Then
            Dim Rule As Rule
            Rule = New Rule("Expression", False, 1, True)
            Rule.Add(New MemberExpression)
            Rule.Add(New WordExpression)
            Rule.Add(New QuotedExpression)
            Rule.Add(New SetExpression)
            Rule.Add(New FunctionExpression(True))
            Rule.Add(New SetFunctionExpression(True))
            Rule.Add(New TupleSetExpression)
            Rule.Add(New CaseExpression(True))
            Rule.Add(New StringExpression)
            Rule.Add(New NumericExpression)
            Rule.Add(New BooleanExpression)
            ' A nested alias uses the declaration-only form, which avoids infinite recursion in
            ' this constructor.
            Rule.Add(New AsExpression(True))
            Rule.Add(New ParameterExpression(True))
            Rules.Add(Rule)

            Rule = New Rule("As", False, 2, True)
            Rule.Add(New KeywordExpression("as"))
            Rule.Add(New KeywordArgumentsExpression("as"))
            Rules.Add(Rule)

            Rule = New Rule("Name", False, -1, False)
            Rule.Add(New WordExpression)
            Rules.Add(Rule)
        End If
    End Sub

    'Override OnRuleOK in order to check the container of an as expression
    Friend Overrides Function OnRuleOk(ByVal RuleIndex As Integer, ByVal Expression As Expression) As Boolean
        Select Case RuleIndex
            ' Rule 2 is the alias name.
            Case 2
                Dim document As MDXDocumentExpression = Nothing
                Dim Search As Expression = ParentExpression
                ' The loop keeps the last match while climbing, so document ends up as the
                ' outermost MDXDocumentExpression ancestor.
                Do While Not Search Is Nothing
                    If TypeOf Search Is MDXDocumentExpression Then
                        document = Search
                    End If
                    Search = Search.ParentExpression
                Loop
                If Not document Is Nothing Then
                    ' A name already in WithExpression.Items produces a duplicate-name warning,
                    ' and the first registration is kept. A new name is added with this
                    ' AsExpression as its item. Without any document ancestor, nothing is
                    ' recorded.
                    If document.WithExpression.Items.Contains(Expression.Expression) Then
                        DocumentRuleSet.Messages.Add(New WarningDuplicateName(Expression.Expression, Expression.Start, Expression))
                    Else
                        document.WithExpression.Items.Add(Me, Expression.Expression)
                    End If
                End If
        End Select
        Return MyBase.OnRuleOk(RuleIndex, Expression)
    End Function

    Friend Overrides Sub OnArgument(ByVal Argument As Expression)
        ' After AS, a nested AsExpression or a word (the alias name) stays here. Any other primary
        ' expression means the alias is complete.
        If mvarWasAs And TypeOf Argument Is PrimaryExpression Then
            If TypeOf Argument Is AsExpression Then
                MyBase.OnArgument(Argument)
            ElseIf TypeOf Argument Is WordExpression Then
                MyBase.OnArgument(Argument)
            Else
                Dim element As Expression = ParentExpression
                ' Climbs past every enclosing AsExpression, so "x AS a" nested inside another
                ' alias hands the next token to the first non-alias ancestor. That ancestor
                ' becomes current and processes the token.
                Do While TypeOf element Is AsExpression
                    element = element.ParentExpression
                Loop
                CurrentArgument = element
                CurrentArgument.OnArgument(Argument)
            End If
        Else
            ' The flag is set before the base sees "as", and only when the token is a
            ' KeywordExpression.
            If TypeOf Argument Is KeywordExpression And Argument.Expression.ToLower = "as" Then mvarWasAs = True
            MyBase.OnArgument(Argument)
        End If
    End Sub
End Class

''' <summary>
''' The rules are CREATE, repeatable declaratives, then a cube, an action, or members and sets.
''' OnArgument moves the declaratives already parsed into a cube when one arrives.
''' </summary>
Public Class MDXCreateExpression
    Inherits KeywordArgumentsExpression
    Public Sub New(ByVal DeclarationOnly As Boolean)

    End Sub
    Sub New()
        Dim Rule As Rule
        Rule = New Rule("Create expression", False, -1, False)
        Rule.Add(New KeywordExpression("create"))
        Rules.Add(Rule)

        ' This rule carries 1, its own position.
        Rule = New Rule("Declaratives", True, 1, False)
        Rule.Add(New KeywordArgumentsExpression("session"))
        Rule.Add(New KeywordArgumentsExpression("global"))
        Rule.Add(New KeywordArgumentsExpression("static"))
        Rule.Add(New KeywordArgumentsExpression("dynamic"))
        Rule.Add(New KeywordArgumentsExpression("hidden"))
        Rules.Add(Rule)

        ' Both the cube and the action rules carry 5, the position of the terminator rule. The
        ' member/set rule carries 4, its own position.
        Rule = New Rule("Cube", True, 5, False)
        Rule.Add(New CubeExpression)
        Rules.Add(Rule)

        Rule = New Rule("Action", True, 5, False)
        Rule.Add(New KeywordExpression("action"))
        Rules.Add(Rule)

        Rule = New Rule("Member/set/cube/action keyword", False, 4, False)
        Rule.Add(New WithMemberExpression)
        Rule.Add(New WithSetExpression)
        Rules.Add(Rule)

        Rule = New Rule("Terminator", True, -1, False)
        Rule.Add(New Expression(""))
        Rules.Add(Rule)
    End Sub

    'Properties of helper classes
    Public ReadOnly Property Members() As GList
        Get
            ' This GList and the next three are built fresh on each read, each keyed to one child
            ' type.
            Return New GList(Me, GetType(WithMemberExpression))
        End Get
    End Property
    Public ReadOnly Property Sets() As GList
        Get
            Return New GList(Me, GetType(WithSetExpression))
        End Get
    End Property

    Public ReadOnly Property Cubes() As GList
        Get
            Return New GList(Me, GetType(CubeExpression))
        End Get
    End Property

    Public ReadOnly Property Actions() As GList
        Get
            Return New GList(Me, GetType(ActionExpression))
        End Get
    End Property

    Friend Overrides Function OnRuleOk(ByVal RuleIndex As Integer, ByVal Expression As Expression) As Boolean
        Return MyBase.OnRuleOk(RuleIndex, Expression)
    End Function

    Friend Overrides Sub OnArgument(ByVal Argument As Expression)
        If TypeOf Argument Is CubeExpression Then
            ' Every argument after index 0 moves into the cube, in order. For example, with
            ' [create, session, hidden], iteration 1 inserts "session" at cube index 0 and
            ' iteration 2 inserts "hidden" at index 1, leaving [create]. The loop bound is read
            ' once, and Arguments(1) is always the next item to move.
            For index As Integer = 1 To Arguments.Count - 1
                CType(Argument, CubeExpression).Arguments.Insert(index - 1, Arguments(1))
                Arguments.RemoveAt(1)
            Next
            ' The cube is then handled by the base with the moved keywords at the front of its
            ' arguments, where CubeExpression's first rules list SESSION and GLOBAL.
            MyBase.OnArgument(Argument)
        Else
            MyBase.OnArgument(Argument)
        End If
    End Sub
End Class

''' <summary>
''' Nine rules with two routes by their numbers. SESSION carries 2, the first CUBE rule. GLOBAL
''' carries 4, the second CUBE rule. The first cube name carries 8, the FROM rule, so it bypasses
''' STORAGE and the filename used on the second route.
''' </summary>
Public Class CubeExpression
    Inherits KeywordArgumentsExpression
    Sub New()
        Dim Rule As Rule

        Rule = New Rule("Session", True, 2, True)
        Rule.Add(New KeywordArgumentsExpression("session"))
        Rules.Add(Rule)

        Rule = New Rule("Session/global keyword", False, 4, True)
        Rule.Add(New KeywordArgumentsExpression("global"))
        Rules.Add(Rule)

        Rule = New Rule("Cube Keyword", False, -1, False)
        Rule.Add(New KeywordExpression("cube"))
        Rules.Add(Rule)

        Rule = New Rule("Local Cube Name", False, 8, True)
        Rule.Add(New WordExpression)
        Rules.Add(Rule)

        Rule = New Rule("Cube Keyword", False, -1, False)
        Rule.Add(New KeywordExpression("cube"))
        Rules.Add(Rule)

        Rule = New Rule("Local Cube Name", False, -1, True)
        Rule.Add(New WordExpression)
        Rules.Add(Rule)

        Rule = New Rule("Storage Keyword", False, -1, False)
        Rule.Add(New KeywordArgumentsExpression("storage"))
        Rules.Add(Rule)


        Rule = New Rule("Filename", False, -1, False)
        Rule.Add(New QuotedExpression)
        Rules.Add(Rule)

        Rule = New Rule("From Keyword", False, -1, False)
        Rule.Add(New FromExpression)
        Rules.Add(Rule)
    End Sub
End Class
'Helper Classes

Public Class MeasureDefinition
    Inherits KeywordArgumentsExpression
    ''' <summary>
    ''' The rules are MEASURE, then a name. A delimiter ends the definition.
    ''' </summary>
    Sub New()
        Dim Rule As Rule

        Rule = New Rule("Measure keyword", False, -1, False)
        Rule.Add(New KeywordExpression("measure"))
        Rules.Add(Rule)

        Rule = New Rule("Measure name", False, -1, False)
        Rule.Add(New WordExpression)
        Rule.Add(New MemberExpression(True))
        Rules.Add(Rule)
    End Sub

    Friend Overrides Sub OnArgument(ByVal Argument As Expression)
        If TypeOf Argument Is DelimiterExpression Then
            CurrentArgument = ParentExpression
            ' The delimiter is passed to the parent, which becomes current, so the comma separates
            ' this definition from the next one.
            CurrentArgument.OnArgument(Argument)
        Else
            MyBase.OnArgument(Argument)
        End If
    End Sub
End Class

''' <summary>
''' The rules are DIMENSION, then a word, member or function name. A delimiter returns control to
''' the parent.
''' </summary>
Public Class DimensionDefinition
    Inherits KeywordArgumentsExpression
    Sub New()
        Dim Rule As Rule

        Rule = New Rule("Dimension Keyword", False, -1, False)
        Rule.Add(New KeywordExpression("dimension"))
        Rules.Add(Rule)

        Rule = New Rule("Dimension Name", False, -1, False)
        Rule.Add(New WordExpression)
        Rule.Add(New MemberExpression(True))
        Rule.Add(New FunctionExpression(True))
        Rules.Add(Rule)
    End Sub

    Friend Overrides Sub OnArgument(ByVal Argument As Expression)
        If TypeOf Argument Is DelimiterExpression Then
            ' The parent takes over and handles the delimiter itself, which ends this definition.
            CurrentArgument = ParentExpression
            CurrentArgument.OnArgument(Argument)
        Else
            MyBase.OnArgument(Argument)
        End If
    End Sub
End Class

''' <summary>
''' The rules are LEVEL, then a word or member name. A delimiter ends the definition and is handled
''' by the parent.
''' </summary>
Public Class LevelDefinition
    Inherits KeywordArgumentsExpression
    Sub New()
        Dim Rule As Rule

        Rule = New Rule("Level Keyword", False, -1, False)
        Rule.Add(New KeywordExpression("level"))
        Rules.Add(Rule)

        Rule = New Rule("Level Name", False, -1, False)
        Rule.Add(New WordExpression)
        Rule.Add(New MemberExpression(True))
        Rules.Add(Rule)
    End Sub
    Friend Overrides Sub OnArgument(ByVal Argument As Expression)
        If TypeOf Argument Is DelimiterExpression Then
            CurrentArgument = ParentExpression
            CurrentArgument.OnArgument(Argument)
        Else
            MyBase.OnArgument(Argument)
        End If
    End Sub
End Class

''' <summary>
''' The rules are MEMBER, then a word or member name. A delimiter returns control to the parent.
''' </summary>
Public Class MemberDefinition
    Inherits KeywordArgumentsExpression
    Sub New()
        Dim Rule As Rule

        Rule = New Rule("Member Keyword", False, -1, False)
        Rule.Add(New KeywordExpression("member"))
        Rules.Add(Rule)

        Rule = New Rule("Member Name", False, -1, False)
        Rule.Add(New WordExpression)
        Rule.Add(New MemberExpression(True))
        Rules.Add(Rule)
    End Sub

    Friend Overrides Sub OnArgument(ByVal Argument As Expression)
        If TypeOf Argument Is DelimiterExpression Then
            ' The parent becomes current and processes the delimiter, which ends this definition.
            CurrentArgument = ParentExpression
            CurrentArgument.OnArgument(Argument)
        Else
            MyBase.OnArgument(Argument)
        End If
    End Sub
End Class

''' <summary>
''' Holds a single rule with one keyword candidate.
''' </summary>
Public Class ActionExpression
    Inherits KeywordArgumentsExpression
    Public Sub New()
        Dim Rule As Rule

        Rule = New Rule("Action Keyword", False, -1, False)
        Rule.Add(New KeywordExpression("member"))
        Rules.Add(Rule)

    End Sub
End Class
