''' <summary>
''' Configures the MDX grammar tables that the base DocumentRuleSet parses with, and reshapes the
''' expression tree as each MDX keyword is met. The constructor fills SequenceDeclarations (quotes,
''' brackets, comments, parentheses), KeywordDeclarations, Operators2Functions and two
''' FunctionDeclarations built from the private m_Get*Rule helpers, then calls Prepare.
''' HandleKeywordArgument, an override of the base rule set, receives each keyword or comma found
''' under Argument. It walks ParentExpression links to find the enclosing MDXDocumentExpression,
''' WithExpression, SelectExpression, FromExpression, CubeExpression or DrillThroughExpression,
''' creates or reuses the matching node, and sets CurrentArgument so that later tokens land in it.
''' The shared helpers map expression types to display names and parse a lone string into one
''' expression of a requested type.
''' </summary>
Public Class MDXDocumentRuleSet
	Inherits GarroTix.CP3.Expressions.DocumentRuleSet

	Public Sub New()

		MyBase.New()
		' Each sequence is stored under its start tag; a double quote both opens and closes a
		' string, as the single quote does two lines below.
		SequenceDeclarations.Add(New SequenceDeclaration("""", """"), """")
		' Square brackets get NestingBehaviourEnum.RaiseError, unlike block comments, parentheses
		' and braces, which get Stack; the other entries keep the constructor's default nesting
		' mode.
		SequenceDeclarations.Add(New SequenceDeclaration("[", "]", SequenceDeclaration.NestingBehaviourEnum.RaiseError), "[")
		SequenceDeclarations.Add(New SequenceDeclaration("'", "'"), "'")
		SequenceDeclarations.Add(New SequenceDeclaration("/*", "*/", SequenceDeclaration.NestingBehaviourEnum.Stack), "/*")
		' Line comments have vbLf as their end tag, so they run to the next line feed instead of
		' to a closing symbol.
		SequenceDeclarations.Add(New SequenceDeclaration("--", vbLf), "--")
		SequenceDeclarations.Add(New SequenceDeclaration("//", vbLf), "//")
		SequenceDeclarations.Add(New SequenceDeclaration("(", ")", SequenceDeclaration.NestingBehaviourEnum.Stack), "(")
		SequenceDeclarations.Add(New SequenceDeclaration("{", "}", SequenceDeclaration.NestingBehaviourEnum.Stack), "}")
		' The same word is also registered as a keyword near the end of the keyword list.
		SequenceDeclarations.Add(New SequenceDeclaration("rem", vbLf), "REM")
		' Multi-word entries such as "calculated member", "cell calculation", "dimension
		' properties", "cell properties" and "use library" sit beside their single words;
		' HandleKeywordArgument matches them by joining the previous word and the current keyword
		' with one space, e.g. "cell" followed by "calculation" gives "cell calculation".
		KeywordDeclarations.Add(New KeywordDeclaration("cp_mdx"), "cp_mdx")
		KeywordDeclarations.Add(New KeywordDeclaration("text"), "text")
		KeywordDeclarations.Add(New KeywordDeclaration("create"), "create")
		KeywordDeclarations.Add(New KeywordDeclaration("calculated"), "calculated")
		KeywordDeclarations.Add(New KeywordDeclaration("session"), "session")
		KeywordDeclarations.Add(New KeywordDeclaration("global"), "global")
		KeywordDeclarations.Add(New KeywordDeclaration("static"), "static")
		KeywordDeclarations.Add(New KeywordDeclaration("dynamic"), "dynamic")
		KeywordDeclarations.Add(New KeywordDeclaration("hidden"), "hidden")
		KeywordDeclarations.Add(New KeywordDeclaration("calculated member"), "calculated member")
		KeywordDeclarations.Add(New KeywordDeclaration("cube"), "cube")
		KeywordDeclarations.Add(New KeywordDeclaration("storage"), "storage")
		KeywordDeclarations.Add(New KeywordDeclaration("maeasure"), "measure")
		KeywordDeclarations.Add(New KeywordDeclaration("level"), "level")
		KeywordDeclarations.Add(New KeywordDeclaration("with"), "with")
		KeywordDeclarations.Add(New KeywordDeclaration("member"), "member")
		KeywordDeclarations.Add(New KeywordDeclaration("as"), "as")
		KeywordDeclarations.Add(New KeywordDeclaration("set"), "set")
		KeywordDeclarations.Add(New KeywordDeclaration("cache"), "cache")
		KeywordDeclarations.Add(New KeywordDeclaration("cell"), "cell")
		KeywordDeclarations.Add(New KeywordDeclaration("calculation"), "calculation")
		KeywordDeclarations.Add(New KeywordDeclaration("cell calculation"), "cell calculation")
		KeywordDeclarations.Add(New KeywordDeclaration("for"), "for")
		KeywordDeclarations.Add(New KeywordDeclaration("select"), "select")
		KeywordDeclarations.Add(New KeywordDeclaration("non"), "non")
		KeywordDeclarations.Add(New KeywordDeclaration("empty"), "empty")
		KeywordDeclarations.Add(New KeywordDeclaration("non empty"), "non empty")
		KeywordDeclarations.Add(New KeywordDeclaration("dimension"), "dimension")
		KeywordDeclarations.Add(New KeywordDeclaration("dimension properties"), "dimension properties")
		KeywordDeclarations.Add(New KeywordDeclaration("on"), "on")
		KeywordDeclarations.Add(New KeywordDeclaration("columns"), "columns")
		KeywordDeclarations.Add(New KeywordDeclaration("rows"), "rows")
		KeywordDeclarations.Add(New KeywordDeclaration("pages"), "pages")
		KeywordDeclarations.Add(New KeywordDeclaration("sections"), "sections")
		KeywordDeclarations.Add(New KeywordDeclaration("chapters"), "chapters")
		KeywordDeclarations.Add(New KeywordDeclaration("from"), "from")
		KeywordDeclarations.Add(New KeywordDeclaration("where"), "where")
		KeywordDeclarations.Add(New KeywordDeclaration("rem"), "rem")
		KeywordDeclarations.Add(New KeywordDeclaration("cell properties"), "cell properties")
		KeywordDeclarations.Add(New KeywordDeclaration("when"), "when")
		KeywordDeclarations.Add(New KeywordDeclaration("then"), "then")
		KeywordDeclarations.Add(New KeywordDeclaration("case"), "case")
		KeywordDeclarations.Add(New KeywordDeclaration("else"), "else")
		KeywordDeclarations.Add(New KeywordDeclaration("end"), "end")
		KeywordDeclarations.Add(New KeywordDeclaration("drillthrough"), "drillthrough")
		KeywordDeclarations.Add(New KeywordDeclaration("maxrows"), "maxrows")
		KeywordDeclarations.Add(New KeywordDeclaration("firstrowset"), "firstrowset")
		KeywordDeclarations.Add(New KeywordDeclaration("return"), "return")
		KeywordDeclarations.Add(New KeywordDeclaration("use library"), "use library")
		' Each operator is paired with a function name that ConvertOperators2Functions works from;
		' several operators share a name, e.g. "<>" and "!=" both map to "not eqvivalent", "or"
		' and "|" to "disjunction", "not" and "!" to "negation".
		Operators2Functions.Add(New Operator2Function("*", "crossjoin"), "*")
		Operators2Functions.Add(New Operator2Function("/", "division"), "/")
		' The optional third argument is True only for "existing", "not", "!" and "&".
		Operators2Functions.Add(New Operator2Function("existing", "existing", True), "existing")
		Operators2Functions.Add(New Operator2Function("+", "union"), "+")
		Operators2Functions.Add(New Operator2Function("-", "except"), "-")
		Operators2Functions.Add(New Operator2Function(":", "range"), ":")
		Operators2Functions.Add(New Operator2Function("=", "eqvivalent"), "=")
		Operators2Functions.Add(New Operator2Function("<>", "not eqvivalent"), "<>")
		Operators2Functions.Add(New Operator2Function("!=", "not eqvivalent"), "!=")
		Operators2Functions.Add(New Operator2Function(">", "higher than"), ">")
		Operators2Functions.Add(New Operator2Function("<", "smaller than"), "<")
		Operators2Functions.Add(New Operator2Function(">=", "higher or equal to"), ">=")
		Operators2Functions.Add(New Operator2Function("<=", "smaller or equal to"), "<=")
		Operators2Functions.Add(New Operator2Function("not", "negation", True), "not")
		Operators2Functions.Add(New Operator2Function("!", "negation", True), "!")
		Operators2Functions.Add(New Operator2Function("is", "is"), "is")
		Operators2Functions.Add(New Operator2Function("and", "conjunction"), "and")
		Operators2Functions.Add(New Operator2Function("&", "member key separator", True), "&")
		Operators2Functions.Add(New Operator2Function("or", "disjunction"), "or")
		Operators2Functions.Add(New Operator2Function("|", "disjunction"), "|")
		Operators2Functions.Add(New Operator2Function("xor", "(s1 - s2) + (s2 - s1)"), "xor")
		' Each FunctionDeclaration holds an ordered list of rules, one per position: name, open
		' bracket, arguments separated by commas, close bracket, so "sum" expects the shape sum(a,
		' b).
		Dim crFunctionDefintion As GarroTix.CP3.Expressions.FunctionDeclaration
		crFunctionDefintion = New GarroTix.CP3.Expressions.FunctionDeclaration("sum")
		crFunctionDefintion.Rules.Add(m_GetNameRule(crFunctionDefintion.Name))
		crFunctionDefintion.Rules.Add(m_GetOpenFunctionRule())
		' m_GetMemberRule accepts a numeric expression, a word, a member or a set.
		crFunctionDefintion.Rules.Add(m_GetMemberRule("Argument 1"))
		crFunctionDefintion.Rules.Add(m_GetSeparatorRule())
		crFunctionDefintion.Rules.Add(m_GetMemberRule("Argument 2"))
		crFunctionDefintion.Rules.Add(m_GetCloseFunctionRule())
		' Stored under the lower-cased name, e.g. "DrilldownLevel" goes under "drilldownlevel".
		FunctionDeclarations.Add(crFunctionDefintion, crFunctionDefintion.Name.ToLower)
		crFunctionDefintion = New GarroTix.CP3.Expressions.FunctionDeclaration("DrilldownLevel")
		crFunctionDefintion.Rules.Add(m_GetNameRule(crFunctionDefintion.Name))
		crFunctionDefintion.Rules.Add(m_GetOpenFunctionRule())
		crFunctionDefintion.Rules.Add(m_GetSetRule("Set"))
		crFunctionDefintion.Rules.Add(m_GetSeparatorRule())
		' Only this level rule is marked optional; the separators on both sides of it stay
		' mandatory, and the third position accepts a numeric expression under the name "Level" as
		' well.
		Dim crRule As Rule = m_GetLevelRule("Level")
		crRule.IsOptional = True
		crFunctionDefintion.Rules.Add(crRule)
		crFunctionDefintion.Rules.Add(m_GetSeparatorRule())
		crFunctionDefintion.Rules.Add(m_GetNumericRule("Level"))
		crFunctionDefintion.Rules.Add(m_GetCloseFunctionRule())
		FunctionDeclarations.Add(crFunctionDefintion, crFunctionDefintion.Name.ToLower)
		' Called last, once every sequence, keyword, operator and function table above has been
		' filled.
		Me.Prepare()
	End Sub

	''' <summary>
	''' Builds the first rule of a function declaration: one alternative, a WordExpression holding
	''' the lower-cased function name.
	''' </summary>
	Private Function m_GetNameRule(ByVal Name As String) As Rule
		Dim crRule As Rule
		crRule = New Rule(Name)
		crRule.Add(New WordExpression(Name.ToLower))
		Return crRule
	End Function

	''' <summary>
	''' Both bracket rules carry a single BracketExpression alternative, for "(" here and for ")" in
	''' the closing rule.
	''' </summary>
	Private Function m_GetOpenFunctionRule() As Rule
		Dim crRule As Rule
		crRule = New Rule("(")
		crRule.Add(New BracketExpression("("))
		Return crRule
	End Function

	Private Function m_GetCloseFunctionRule() As Rule
		Dim crRule As Rule
		crRule = New Rule("(")
		crRule.Add(New BracketExpression(")"))
		Return crRule
	End Function

	''' <summary>
	''' Each Add lists another alternative accepted at this argument position: a number, a word, a
	''' member or a function.
	''' </summary>
	Private Function m_GetNumericRule(ByVal Name As String) As Rule
		Dim crRule As Rule
		crRule = New Rule(Name)
		crRule.Add(New NumericExpression)
		crRule.Add(New WordExpression(""))
		crRule.Add(New MemberExpression(True))
		crRule.Add(New FunctionExpression(True))
		Return crRule
	End Function

	''' <summary>
	''' Same alternatives as the numeric rule plus a set function, so one argument slot of "sum" may
	''' hold a number or a set.
	''' </summary>
	Private Function m_GetMemberRule(ByVal Name As String) As Rule
		Dim crRule As Rule
		crRule = New Rule(Name)
		crRule.Add(New NumericExpression)
		crRule.Add(New WordExpression(""))
		crRule.Add(New MemberExpression(True))
		crRule.Add(New FunctionExpression(True))
		crRule.Add(New SetFunctionExpression(True))
		Return crRule
	End Function

	''' <summary>
	''' Like the member rule but without NumericExpression, so a bare number is not among its
	''' alternatives.
	''' </summary>
	Private Function m_GetSetRule(ByVal Name As String) As Rule
		Dim crRule As Rule
		crRule = New Rule(Name)
		crRule.Add(New WordExpression(""))
		crRule.Add(New MemberExpression(True))
		crRule.Add(New FunctionExpression(True))
		crRule.Add(New SetFunctionExpression(True))
		Return crRule
	End Function

	''' <summary>
	''' Accepts only a word, a member or a function; neither numbers nor set functions are listed.
	''' </summary>
	Private Function m_GetLevelRule(ByVal Name As String) As Rule
		Dim crRule As Rule
		crRule = New Rule(Name)
		crRule.Add(New WordExpression(""))
		crRule.Add(New MemberExpression(True))
		crRule.Add(New FunctionExpression(True))
		Return crRule
	End Function

	''' <summary>
	''' Rule named "," whose only alternative is a comma DelimiterExpression; it separates function
	''' arguments.
	''' </summary>
	Private Function m_GetSeparatorRule() As Rule
		Dim crRule As Rule
		crRule = New Rule(",")
		crRule.Add(New DelimiterExpression(","))
		Return crRule
	End Function

	''' <summary>
	''' Returns the character index where scanning resumes: CharIndex + 1 for a comma, to step over
	''' that one character, and CharIndex unchanged for every keyword or word, which the caller has
	''' already consumed.
	''' </summary>
	Public Overrides Function HandleKeywordArgument(ByVal Argument As GarroTix.CP3.Expressions.ExpressionWithArguments, ByVal Keyword As String, ByVal Expression As String, ByVal CharIndex As Integer) As Integer
		Dim crKeywordArguments As KeywordArgumentsExpression = Nothing
		Dim crSecondaryExpression As Integer
		Dim crParent As ExpressionWithArguments
		' A comma goes into Argument.CurrentArgument, not into Argument itself, so it belongs to
		' whatever node the last keyword opened.
		If Keyword = "," Then
			Argument.CurrentArgument.OnArgument(New DelimiterExpression(","))
			Return CharIndex + 1
		End If
		' Multi-word branch: the current keyword may complete a phrase with the word before it; if
		' no phrase matches, control falls through to the single-keyword handling below.
		If Me.DoubleKeywordDeclarations.Contains(Keyword) Then
			Dim crCurrentKeywordDeclaration As DoubleKeywordDeclaration = Me.DoubleKeywordDeclarations.Item(Keyword)
			Dim crKeywordExpression As Expressions.Expression
			Dim crPrevKeyword As String
			' Walks back from the last argument over SecondaryExpression entries using each
			' expression's Index, which must equal its position in Argument.Arguments; e.g. [Word
			' "cell", Secondary] steps from index 1 to the word at 0, and a secondary at index 0
			' yields Nothing.
			If Argument.Arguments.Count > 0 Then
				crKeywordExpression = Argument.Arguments.Item(Argument.Arguments.Count - 1)
				While TypeOf crKeywordExpression Is Expressions.SecondaryExpression
					If crKeywordExpression.Index = 0 Then
						crKeywordExpression = Nothing
					Else
						crKeywordExpression = Argument.Arguments.Item(crKeywordExpression.Index - 1)
					End If
				End While
				If Not crKeywordExpression Is Nothing Then
					' Only a keyword, a word or a keyword-arguments node can start a phrase; the
					' test against FirstWords uses the raw text, and only the joined phrase is
					' lower-cased.
					If TypeOf crKeywordExpression Is Expressions.KeywordArgumentsExpression OrElse TypeOf crKeywordExpression Is Expressions.KeywordExpression OrElse TypeOf crKeywordExpression Is Expressions.WordExpression Then
						If crCurrentKeywordDeclaration.FirstWords.Contains(crKeywordExpression.Expression) Then
							crPrevKeyword = crKeywordExpression.Expression.ToLower & " " & Keyword.ToLower
							Select Case crPrevKeyword
								Case "cell calculation"
									crParent = Argument
									' The new node is attached to the nearest WithExpression
									' ancestor, or to Argument when there is none.
									Do Until crParent Is Nothing OrElse TypeOf crParent Is Expressions.WithExpression
										crParent = crParent.ParentExpression
									Loop
									If crParent Is Nothing Then crParent = Argument
									crKeywordArguments = New Expressions.WithCellCalculationExpression
									' Sucht alle Kandidaten für cell calculation
									Dim crIndexExpression As Integer = crKeywordExpression.Index
									crKeywordArguments.Arguments.Add(New Expressions.KeywordExpression(crKeywordExpression.Expression))
									' The For bound is evaluated once; each pass copies the item
									' after the fixed index and removes the one at it. Trace: [A,
									' cell, S1, S2] with index 1 runs twice, copying S1 then S2
									' and leaving [A, S2]; the RemoveAt below then leaves [A], and
									' the node holds [cell, S1, S2, calculation].
									For crSecondaryExpression = crKeywordExpression.Index + 1 To Argument.Arguments.Count - 1
										crKeywordArguments.Arguments.Add(Argument.Arguments.Item(crIndexExpression + 1))
										Argument.Arguments.RemoveAt(crIndexExpression)
									Next
									' Removes the last item still at the first word's index; when
									' nothing followed the first word, the loop ran zero times and
									' this removes the first word itself.
									Argument.Arguments.RemoveAt(crIndexExpression)
									crKeywordArguments.Arguments.Add(New Expressions.KeywordExpression(Keyword))
									crParent.OnArgument(crKeywordArguments)
									' CurrentArgument is set on the WithExpression ancestor here,
									' while the other phrase cases set it on Argument.
									crParent.CurrentArgument = crKeywordArguments
									Return CharIndex
								' Attached to Argument itself; the first word is copied as a fresh
								' KeywordExpression and the moved arguments follow it, as in the
								' cell calculation case.
								Case "dimension properties"
									' Sucht alle Kandidaten für dimension properties
									crKeywordArguments = New DimensionPropertiesExpression
									Dim crIndexExpression As Integer = crKeywordExpression.Index
									crKeywordArguments.Arguments.Add(New Expressions.KeywordExpression(crKeywordExpression.Expression))
									For crSecondaryExpression = crKeywordExpression.Index + 1 To Argument.Arguments.Count - 1
										crKeywordArguments.Arguments.Add(Argument.Arguments.Item(crIndexExpression + 1))
										Argument.Arguments.RemoveAt(crIndexExpression)
									Next
									Argument.Arguments.RemoveAt(crIndexExpression)
									crKeywordArguments.Arguments.Add(New Expressions.KeywordExpression(Keyword))
									Argument.OnArgument(crKeywordArguments)
									Argument.CurrentArgument = crKeywordArguments
									Return CharIndex
								Case "cell properties"
									crParent = Argument
									' Cell properties attach to the enclosing
									' MDXDocumentExpression, or to Argument if none is found, but
									' CurrentArgument is still set on Argument.
									Do Until crParent Is Nothing OrElse TypeOf crParent Is Expressions.MDXDocumentExpression
										crParent = crParent.ParentExpression
									Loop
									If crParent Is Nothing Then crParent = Argument
									crKeywordArguments = New CellPropertiesExpression
									Dim crIndexExpression As Integer = crKeywordExpression.Index
									crKeywordArguments.Arguments.Add(New Expressions.KeywordExpression(crKeywordExpression.Expression))
									For crSecondaryExpression = crKeywordExpression.Index + 1 To Argument.Arguments.Count - 1
										crKeywordArguments.Arguments.Add(Argument.Arguments.Item(crIndexExpression + 1))
										Argument.Arguments.RemoveAt(crIndexExpression)
									Next
									Argument.Arguments.RemoveAt(crIndexExpression)
									crKeywordArguments.Arguments.Add(New Expressions.KeywordExpression(Keyword))
									crParent.OnArgument(crKeywordArguments)
									Argument.CurrentArgument = crKeywordArguments
									Return CharIndex
								Case "calculated member"
									crKeywordArguments = New WithMemberExpression
									Dim crIndexExpression As Integer = crKeywordExpression.Index
									' Unlike the other phrase cases, this loop starts at the first
									' word itself, so the original "calculated" expression and
									' everything after it move unchanged and no fresh
									' KeywordExpression is made for the first word.
									For crSecondaryExpression = crKeywordExpression.Index To Argument.Arguments.Count - 1
										crKeywordArguments.Arguments.Add(Argument.Arguments.Item(crIndexExpression))
										Argument.Arguments.RemoveAt(crIndexExpression)
									Next
									crKeywordArguments.Arguments.Add(New Expressions.KeywordExpression(Keyword))
									Argument.OnArgument(crKeywordArguments)
									Argument.CurrentArgument = crKeywordArguments
									Return CharIndex
								Case "use library"
									crParent = Argument
									crKeywordArguments = New UseLibraryExpression
									Dim crIndexExpression As Integer = crKeywordExpression.Index
									crKeywordArguments.Arguments.Add(New Expressions.KeywordExpression(crKeywordExpression.Expression))
									For crSecondaryExpression = crKeywordExpression.Index + 1 To Argument.Arguments.Count - 1
										crKeywordArguments.Arguments.Add(Argument.Arguments.Item(crIndexExpression + 1))
										Argument.Arguments.RemoveAt(crIndexExpression)
									Next
									Argument.Arguments.RemoveAt(crIndexExpression)
									crKeywordArguments.Arguments.Add(New Expressions.KeywordExpression(Keyword))
									' A use library statement must live in a document: the nearest
									' MDXDocumentExpression ancestor receives it through
									' Arguments.Add; if there is none, a new document is built
									' with this node first, followed by empty With, Select, From
									' and Where parts, and added to Argument.
									Do Until crParent Is Nothing OrElse TypeOf crParent Is MDXDocumentExpression
										crParent = crParent.ParentExpression
									Loop
									If crParent Is Nothing Then
										crParent = New MDXDocumentExpression
										crParent.OnArgument(crKeywordArguments)
										crParent.OnArgument(New WithExpression)
										crParent.OnArgument(New SelectExpression)
										crParent.OnArgument(New FromExpression)
										crParent.OnArgument(New WhereExpression)
										Argument.Arguments.Add(crParent)
									Else
										crParent.Arguments.Add(crKeywordArguments)
									End If
									Argument.CurrentArgument = crKeywordArguments
									Return CharIndex
								' Any other phrase rebuilds each moved argument as a plain
								' WordExpression from its Expression text, so the original
								' expression types are dropped, and CurrentArgument is left
								' unchanged.
								Case Else
									crKeywordArguments = New KeywordArgumentsExpression
									Dim crIndexExpression As Integer = crKeywordExpression.Index
									For crSecondaryExpression = crKeywordExpression.Index To Argument.Arguments.Count - 1
										crKeywordArguments.OnArgument(New WordExpression(Argument.Arguments.Item(crIndexExpression).Expression))
										Argument.Arguments.RemoveAt(crIndexExpression)
									Next
									crKeywordArguments.OnArgument(New KeywordExpression(Keyword))
									Argument.OnArgument(crKeywordArguments)
									Return CharIndex
							End Select
						End If
					End If
				End If
			End If
		End If

		' Reached when the keyword is not the second half of a phrase, or when the word before it
		' did not complete one.
		If KeywordDeclarations.Contains(Keyword) Then
			Select Case Keyword.ToLower
				Case "create"
					Dim crStatement As ExpressionWithArguments
					crStatement = Argument
					' Finds the enclosing MDXDocumentExpression; if the chain ends without one, a
					' new document is added under Argument to hold the statement.
					Do Until TypeOf crStatement Is MDXDocumentExpression
						crStatement = crStatement.ParentExpression
						If crStatement Is Nothing Then
							Exit Do
						End If
					Loop
					If crStatement Is Nothing Then
						crStatement = New MDXDocumentExpression
						Argument.Arguments.Add(crStatement)
					End If
					crKeywordArguments = New MDXCreateExpression
					crKeywordArguments.Arguments.Add(New Expressions.KeywordExpression(Keyword))
					' Added with Arguments.Add rather than OnArgument, and made the current
					' argument so the following tokens fill the create statement.
					crStatement.Arguments.Add(crKeywordArguments)

					Argument.CurrentArgument = crKeywordArguments
					Return CharIndex
				Case "drillthrough"
					Dim crStatement As ExpressionWithArguments
					crStatement = Argument
					Do Until TypeOf crStatement Is MDXDocumentExpression
						crStatement = crStatement.ParentExpression
						If crStatement Is Nothing Then
							Exit Do
						End If
					Loop
					If crStatement Is Nothing Then
						crStatement = New MDXDocumentExpression
						Argument.Arguments.Add(crStatement)
					End If
					crKeywordArguments = New DrillThroughExpression
					crKeywordArguments.Arguments.Add(New Expressions.KeywordExpression(Keyword))
					crStatement.Arguments.Add(crKeywordArguments)

					Argument.CurrentArgument = crKeywordArguments
					Return CharIndex
				Case "return"
					Dim crStatement As ExpressionWithArguments
					crStatement = Argument
					' Return only opens a DrillthroughReturnExpression inside a
					' DrillThroughExpression ancestor; elsewhere it stays a plain keyword and
					' CurrentArgument is unchanged.
					Do Until TypeOf crStatement Is DrillThroughExpression
						crStatement = crStatement.ParentExpression
						If crStatement Is Nothing Then
							Exit Do
						End If
					Loop
					If TypeOf crStatement Is DrillThroughExpression Then
						Dim crRet As New DrillthroughReturnExpression
						crRet.OnArgument(New KeywordExpression(Keyword))
						crStatement.OnArgument(crRet)
						Argument.CurrentArgument = crRet
					Else
						Argument.OnArgument(New Expressions.KeywordExpression(Keyword))
					End If
					Return CharIndex
				Case "measure"
					crKeywordArguments = New MeasureDefinition
					crKeywordArguments.Arguments.Add(New Expressions.KeywordExpression(Keyword))
					Argument.OnArgument(crKeywordArguments)
					Argument.CurrentArgument = crKeywordArguments
					Return CharIndex
				Case "dimension"
					Dim crStatement As ExpressionWithArguments
					crStatement = Argument
					' Inside a SELECT, "dimension" stays a plain KeywordExpression, which lets a
					' following "properties" pair with it in the phrase branch above; outside a
					' SELECT it opens a DimensionDefinition.
					Do Until TypeOf crStatement Is SelectExpression
						crStatement = crStatement.ParentExpression
						If crStatement Is Nothing Then
							Exit Do
						End If
					Loop
					If TypeOf crStatement Is SelectExpression Then
						Argument.OnArgument(New Expressions.KeywordExpression(Keyword))
						Return CharIndex
					End If
					crKeywordArguments = New DimensionDefinition
					crKeywordArguments.Arguments.Add(New Expressions.KeywordExpression(Keyword))
					Argument.OnArgument(crKeywordArguments)
					Argument.CurrentArgument = crKeywordArguments
					Return CharIndex
				Case "level"
					crKeywordArguments = New LevelDefinition
					crKeywordArguments.Arguments.Add(New Expressions.KeywordExpression(Keyword))
					Argument.OnArgument(crKeywordArguments)
					Argument.CurrentArgument = crKeywordArguments
					Return CharIndex
				Case "case"
					crKeywordArguments = New CaseExpression
					crKeywordArguments.Arguments.Add(New KeywordExpression(Keyword))
					' Uses Arguments.Add instead of OnArgument, then routes the branches and
					' values that follow into the case node.
					Argument.Arguments.Add(crKeywordArguments)
					Argument.CurrentArgument = crKeywordArguments
					Return CharIndex
				Case "with"
					Dim crStatement As MDXDocumentExpression
					' A top-level document list first gets a new MDXDocumentExpression, and
					' Argument is redirected to it so the branch below treats it as the document.
					If TypeOf Argument Is MDXDocumentsExpression Then
						crStatement = New MDXDocumentExpression
						Argument.OnArgument(crStatement)
						Argument = crStatement
					End If
					crParent = Argument
					If TypeOf Argument Is MDXDocumentExpression Then
						' An Stelle eines Select-Documents
						crKeywordArguments = New WithExpression
						With CType(Argument, MDXDocumentExpression)
							.OnArgument(crKeywordArguments)
							.OnArgument(New SelectExpression)
							.OnArgument(New FromExpression)
							.OnArgument(New WhereExpression)
						End With
					ElseIf TypeOf Argument Is FunctionExpression Then
						' Als Parameter einer Function
						crStatement = New MDXDocumentExpression
						crParent.OnArgument(crStatement)
						With crStatement
							.OnArgument(New WithExpression)
							.OnArgument(New SelectExpression)
							.OnArgument(New FromExpression)
							.OnArgument(New WhereExpression)
						End With
						crKeywordArguments = crStatement.WithExpression
					End If
					' Neither a document nor a function: the nearest MDXDocumentsExpression
					' ancestor gets a new document, and Argument is redirected there so
					' CurrentArgument is set on the list; without such an ancestor the new
					' document goes under Argument.
					If crKeywordArguments Is Nothing Then
						crParent = Argument
						Do Until crParent Is Nothing OrElse TypeOf crParent Is MDXDocumentsExpression
							crParent = crParent.ParentExpression
						Loop
						If TypeOf crParent Is MDXDocumentsExpression Then
							Argument = crParent
							crStatement = New MDXDocumentExpression
							crParent.OnArgument(crStatement)
							crKeywordArguments = New WithExpression
							With crStatement
								.OnArgument(crKeywordArguments)
								.OnArgument(New SelectExpression)
								.OnArgument(New FromExpression)
								.OnArgument(New WhereExpression)
							End With
						Else
							crParent = Argument
							crStatement = New MDXDocumentExpression
							crKeywordArguments = New WithExpression
							With crStatement
								.OnArgument(crKeywordArguments)
								.OnArgument(New SelectExpression)
								.OnArgument(New FromExpression)
								.OnArgument(New WhereExpression)
							End With
							crParent.OnArgument(crStatement)
						End If
					End If
					crKeywordArguments.OnArgument(New KeywordExpression(Keyword))
					Argument.CurrentArgument = crKeywordArguments
					Return CharIndex
				Case "member", "set", "cache"
					Dim crStatement As ExpressionWithArguments
					crStatement = Argument
					' Member, set and cache are definitions only inside a WithExpression or
					' CubeExpression ancestor; with neither, the word is kept as a plain keyword
					' and CurrentArgument is unchanged.
					Do Until crStatement Is Nothing OrElse TypeOf crStatement Is WithExpression OrElse TypeOf crStatement Is CubeExpression
						crStatement = crStatement.ParentExpression
					Loop
					If crStatement Is Nothing Then
						Argument.OnArgument(New Expressions.KeywordExpression(Keyword))
					ElseIf TypeOf crStatement Is CubeExpression Then
						crParent = Argument
						crKeywordArguments = New MemberDefinition
						crKeywordArguments.OnArgument(New Expressions.KeywordExpression(Keyword))
						Argument.OnArgument(crKeywordArguments)
						Argument.CurrentArgument = crKeywordArguments
						Return CharIndex
					Else
						' Under WITH, the lower-cased word picks WithMemberExpression,
						' WithSetExpression or WithCacheExpression, and the node is attached to
						' the WithExpression ancestor.
						If Keyword.ToLower = "member" Then
							crKeywordArguments = New WithMemberExpression
						ElseIf Keyword.ToLower = "set" Then
							crKeywordArguments = New WithSetExpression
						ElseIf Keyword.ToLower = "cache" Then
							crKeywordArguments = New WithCacheExpression
						End If
						crKeywordArguments.OnArgument(New Expressions.KeywordExpression(Keyword))
						If crStatement Is Nothing Then
							Argument.OnArgument(crKeywordArguments)
						Else
							crStatement.OnArgument(crKeywordArguments)
						End If
						Argument.CurrentArgument = crKeywordArguments
					End If
					Return CharIndex
				Case "cube"
					crKeywordArguments = New CubeExpression
					crKeywordArguments.Arguments.Add(New Expressions.KeywordExpression(Keyword))
					Argument.OnArgument(crKeywordArguments)
					Argument.CurrentArgument = crKeywordArguments
					Return CharIndex
				Case "select"
					Dim crStatement As MDXDocumentExpression
					Dim crSelect As SelectExpression
					crKeywordArguments = Nothing
					' A DrillThroughExpression, like a document list, gets a new document wrapper
					' so that the SELECT has its own With, Select, From and Where parts.
					If TypeOf Argument Is MDXDocumentsExpression OrElse TypeOf Argument Is DrillThroughExpression Then
						crStatement = New MDXDocumentExpression
						Argument.OnArgument(crStatement)
						Argument = crStatement
					End If
					crParent = Argument
					If TypeOf Argument Is MDXDocumentExpression Then
						' An existing SelectExpression is reused and added again together with
						' fresh With, From and Where parts; a new one is created only when the
						' document has none.
						crSelect = CType(Argument, MDXDocumentExpression).SelectExpression
						If crSelect Is Nothing Then crSelect = New SelectExpression
						With Argument
							.OnArgument(New WithExpression)
							.OnArgument(crSelect)
							.OnArgument(New FromExpression)
							.OnArgument(New WhereExpression)
						End With
					ElseIf TypeOf Argument Is FunctionExpression Then
						crStatement = New MDXDocumentExpression
						crSelect = New SelectExpression
						With crStatement
							.OnArgument(New WithExpression)
							.OnArgument(crSelect)
							.OnArgument(New FromExpression)
							.OnArgument(New WhereExpression)
						End With
						crParent.OnArgument(crStatement)
					Else
						' Inside a WITH clause the SELECT belongs to the same document, so its
						' SelectExpression is taken from the WithExpression's parent, which CType
						' requires to be an MDXDocumentExpression.
						Do Until crParent Is Nothing
							If TypeOf crParent Is Expressions.WithExpression Then
								crSelect = CType(crParent.ParentExpression, MDXDocumentExpression).SelectExpression
								Exit Do
							Else
								crParent = crParent.ParentExpression
							End If
						Loop
					End If
					' No SELECT was found: as for WITH, a new document is opened under the nearest
					' document list, or under Argument when there is none.
					If crSelect Is Nothing Then
						crParent = Argument
						Do Until crParent Is Nothing OrElse TypeOf crParent Is MDXDocumentsExpression
							crParent = crParent.ParentExpression
						Loop
						If TypeOf crParent Is MDXDocumentsExpression Then
							Argument = crParent
							crStatement = New MDXDocumentExpression
							crParent.OnArgument(crStatement)
							crSelect = New SelectExpression
							crStatement.OnArgument(New WithExpression)
							crStatement.OnArgument(crSelect)
							crStatement.OnArgument(New FromExpression)
							crStatement.OnArgument(New WhereExpression)
						Else
							crParent = Argument
							crStatement = New MDXDocumentExpression
							crSelect = New SelectExpression
							With crStatement
								.OnArgument(New WithExpression)
								.OnArgument(crSelect)
								.OnArgument(New FromExpression)
								.OnArgument(New WhereExpression)
							End With
							crParent.OnArgument(crStatement)
						End If
					End If
					crSelect.OnArgument(New KeywordExpression(Keyword))
					Argument.CurrentArgument = crSelect
					Return CharIndex
				Case "from"
					Dim crFrom As FromExpression
					crParent = Argument
					' FROM reuses the FromExpression of the document that owns the enclosing
					' SelectExpression; with no SelectExpression ancestor, crFrom stays Nothing
					' and a new FromExpression is added under Argument.
					Do Until crParent Is Nothing
						If TypeOf crParent Is Expressions.SelectExpression Then
							crFrom = CType(crParent.ParentExpression, MDXDocumentExpression).FromExpression
							Exit Do
						Else
							crParent = crParent.ParentExpression
						End If
					Loop
					If crFrom Is Nothing Then
						crParent = Argument
						crFrom = New FromExpression
						crParent.OnArgument(crFrom)
					End If
					crFrom.OnArgument(New KeywordExpression(Keyword))
					Argument.CurrentArgument = crFrom
					Return CharIndex
				Case "where"
					Dim crWhere As WhereExpression
					crParent = Argument
					' WHERE reuses the document's WhereExpression only when the nearest
					' FromExpression ancestor sits directly in an MDXDocumentExpression; otherwise
					' a new WhereExpression is added under Argument.
					Do Until crParent Is Nothing OrElse TypeOf crParent Is Expressions.FromExpression
						crParent = crParent.ParentExpression
					Loop
					If TypeOf crParent Is Expressions.FromExpression Then
						If TypeOf crParent.ParentExpression Is Expressions.MDXDocumentExpression Then
							crWhere = CType(crParent.ParentExpression, MDXDocumentExpression).WhereExpression
						End If
					End If

					If crWhere Is Nothing Then
						crParent = Argument
						crWhere = New WhereExpression
						crParent.OnArgument(crWhere)
					End If
					crWhere.OnArgument(New Expressions.KeywordExpression(Keyword))
					Argument.CurrentArgument = crWhere
					Return CharIndex
				Case "as"
					Dim crAs As AsExpression
					' In a definition context (CPMDX, a parameter declaration, a WITH member or
					' set, or a member directly inside one of them) "as" just introduces the body,
					' e.g. WITH MEMBER x AS ..., so it becomes a keyword-arguments node and
					' CurrentArgument is unchanged.
					If TypeOf Argument Is Expressions.CPMDX _
			OrElse TypeOf Argument Is Expressions.ParameterDeclaration _
			OrElse TypeOf Argument Is Expressions.WithBaseExpression _
			OrElse (TypeOf Argument Is Expressions.MemberExpression _
			And (TypeOf Argument.ParentExpression Is Expressions.WithBaseExpression _
			Or TypeOf Argument.ParentExpression Is Expressions.ParameterDeclaration)) Then
						crKeywordArguments = New KeywordArgumentsExpression
						crKeywordArguments.OnArgument(New Expressions.KeywordExpression(Keyword))
						Argument.OnArgument(crKeywordArguments)
					Else
						Dim crExpression As ExpressionWithArguments
						Dim crAlias As Expressions.Expression
						Dim crArgumentIndex As Integer
						' Alias case: scans back over trailing SecondaryExpression items to find
						' the aliased expression, e.g. [Member, Secondary, Secondary] ends at
						' index 0; an all-secondary or empty list gives -1.
						crSecondaryExpression = Argument.Arguments.Count - 1
						If crSecondaryExpression > -1 Then
							Do
								If Not TypeOf Argument.Arguments.Item(crSecondaryExpression) Is Expressions.SecondaryExpression Then
									Exit Do
								End If
								crSecondaryExpression = crSecondaryExpression - 1
								If crSecondaryExpression < 0 Then
									Exit Do
								End If
							Loop
						End If
						Dim cbIsOK As Boolean = True
						If crSecondaryExpression < 0 Then
							cbIsOK = False
							crAlias = Nothing
						Else
							crAlias = Argument.Arguments.Item(crSecondaryExpression)
							If Not TypeOf crAlias Is Expressions.WordExpression Then
								' Only words and the listed value kinds (quoted, set, member,
								' function, tuple set, case, string, numeric, boolean, as,
								' parameter) can be aliased; anything else gives an empty
								' AsExpression.
								If Not TypeOf crAlias Is Expressions.QuotedExpression AndAlso Not TypeOf crAlias Is Expressions.SetExpression AndAlso Not TypeOf crAlias Is Expressions.MemberExpression _
					AndAlso Not TypeOf crAlias Is Expressions.FunctionExpression _
					AndAlso Not TypeOf crAlias Is Expressions.TupleSetExpression _
					AndAlso Not TypeOf crAlias Is Expressions.CaseExpression _
					AndAlso Not TypeOf crAlias Is Expressions.StringExpression _
					AndAlso Not TypeOf crAlias Is Expressions.NumericExpression _
					AndAlso Not TypeOf crAlias Is Expressions.BooleanExpression _
					AndAlso Not TypeOf crAlias Is Expressions.AsExpression _
					AndAlso Not TypeOf crAlias Is Expressions.ParameterExpression Then
									cbIsOK = False
								End If
							End If
						End If
						crAs = New AsExpression(False)
						If cbIsOK Then
							' When the aliased item sits inside a MemberExpression or an
							' AsExpression, that whole parent is moved into the new AsExpression,
							' and the AsExpression is appended at the end of the grandparent, not
							' at the removed position.
							If TypeOf crAlias.ParentExpression Is Expressions.MemberExpression _
							OrElse TypeOf crAlias.ParentExpression Is Expressions.AsExpression Then
								crAlias = crAlias.ParentExpression
								crExpression = crAlias.ParentExpression
								crAs.Arguments.Add(crAlias)
								crExpression.Arguments.Remove(crAlias)
								crExpression.OnArgument(crAs)
							Else
								' Otherwise the aliased item and every argument after it move into
								' the AsExpression; the index stays fixed because each RemoveAt
								' shifts the next item into place.
								For crArgumentIndex = crSecondaryExpression To Argument.Arguments.Count - 1
									crAs.Arguments.Add(Argument.Arguments.Item(crSecondaryExpression))
									Argument.Arguments.RemoveAt(crSecondaryExpression)
								Next
								Argument.OnArgument(crAs)
							End If
						Else
							Argument.OnArgument(crAs)
						End If
						crAs.OnArgument(New KeywordExpression(Keyword))
						Argument.CurrentArgument = crAs
					End If
					Return CharIndex
				' Any other declared keyword becomes its own KeywordArgumentsExpression under
				' Argument, and CurrentArgument is left unchanged.
				Case Else
					crKeywordArguments = New KeywordArgumentsExpression
					crKeywordArguments.OnArgument(New Expressions.KeywordExpression(Keyword))
					Argument.OnArgument(crKeywordArguments)
					Return CharIndex
			End Select
		Else
			' Not a declared keyword: the text is added as a plain word to the current argument.
			Dim cwWord As New Expressions.WordExpression(Keyword)
			Argument.CurrentArgument.OnArgument(cwWord)
			Return CharIndex
		End If

	End Function

	''' <summary>
	''' Compares the lower-cased simple type name; unmapped types return Type.Name unchanged, e.g.
	''' WhereExpression gives "Slicer Specification", while any other type keeps its own name.
	''' </summary>
	Public Shared Function GetUserFriendlyTypeName(ByVal Type As Type) As String
		Select Case Type.Name.ToLower
			Case "withmemberexpression"
				Return "Member"
			Case "withsetexpression"
				Return "Set"
			Case "withcellcalculation", "withcellcalculationexpression"
				Return "Cell Calculation"
			Case "withcacheexpression"
				Return "Cache"
			Case "mdxdocumentexpression"
				Return "MDX Document"
			Case "mdxdocumentsexpression"
				Return "MDX Documents"
			Case "axisexpression"
				Return "Axis"
			Case "whereexpression"
				Return "Slicer Specification"
			Case "asexpression"
				Return "As Expression"
		End Select
		Return Type.Name
	End Function

	''' <summary>
	''' Convenience overload that looks up the runtime type of the given expression.
	''' </summary>
	Public Shared Function GetUserFriendlyTypeName(ByVal Expression As Expressions.Expression) As String
		Return GetUserFriendlyTypeName(Expression.GetType)
	End Function

	''' <summary>
	''' Parses Expression as a single expression of Type using a fresh MDXDocumentRuleSet, so
	''' errors, messages and the bracket stack from other parses do not mix in.
	''' </summary>
	Public Shared Function CreateExpression(ByVal Type As Type, ByVal Expression As String) As Expressions.Expression
		Dim crExpressionWithArguments As ExpressionWithArguments
		Dim crExpression As Expressions.Expression
		crExpressionWithArguments = New ExpressionWithArguments(New MDXDocumentRuleSet)
		Dim crRule As Rule = New Rule(Type.Name)
		' Activator.CreateInstance needs a public parameterless constructor on Type; for
		' MemberExpression a plain word is accepted too.
		crRule.Add(System.Activator.CreateInstance(Type))
		If Type Is GetType(MemberExpression) Then crRule.Add(New WordExpression(""))
		crExpressionWithArguments.Rules.Add(crRule)
		crExpressionWithArguments.GetArguments(1, Expression)
		crExpressionWithArguments.DocumentRuleSet.ConvertOperators2Functions()

		If crExpressionWithArguments.DocumentRuleSet.Errors.Count = 0 Then
			' When parsing raised no errors, each entry still on the bracket stack becomes an
			' unclosed-sequence message with position Start + 1 and up to 100 characters taken by
			' Mid from position Start + 2, followed by "...".
			For Each cr As StackEntry In crExpressionWithArguments.DocumentRuleSet.Stack
				crExpressionWithArguments.DocumentRuleSet.Messages.Add(New ErrorUnclosedSequence("bracket", _
																						cr.StartTag, _
																						cr.Argument.Start + 1, _
																						Mid(Expression, cr.Argument.Start + 2, 100) & "...", _
																						cr.Argument))
			Next
		End If
		' Rules are checked only after a clean parse, and the first error found is thrown as a
		' plain Exception carrying its message.
		If crExpressionWithArguments.DocumentRuleSet.Errors.Count = 0 Then crExpressionWithArguments.CheckRules()
		If crExpressionWithArguments.DocumentRuleSet.Errors.Count > 0 Then
			Throw New Exception(crExpressionWithArguments.DocumentRuleSet.Errors.Item(0).Message)
		End If
		' Returns the first parsed argument whose type name equals a type in the single rule, so a
		' MemberExpression request may return a WordExpression; the comparison is by name, not by
		' type identity, and Nothing is returned when no argument matches.
		For Each crExpression In crExpressionWithArguments.Arguments
			For Each crRuleExpression As Expressions.Expression In crExpressionWithArguments.Rules.Item(0)
				If crExpression.GetType.Name = crRuleExpression.GetType.Name Then
					Return crExpression
				End If
			Next
		Next
		Return Nothing
	End Function

End Class
