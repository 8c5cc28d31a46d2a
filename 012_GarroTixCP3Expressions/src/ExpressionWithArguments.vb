''' <summary>
''' Builds and checks a tree of expressions from text. GetArguments scans the text one character or
''' token at a time. It appends each piece to whichever expression the root's CurrentArgument cursor
''' points at. Opening brackets create function nodes and push them on the rule set's stack, and
''' closers pop that stack to move the cursor back out. After parsing, CheckRules matches each
''' node's primary arguments against its ordered Rules list, and errors from both phases go to the
''' shared DocumentRuleSet's Messages. DocumentRuleSet, CurrentArgument and Root are all resolved by
''' walking ParentExpression up to the root, so every node in one tree shares the root's rule set
''' and cursor.
''' </summary>
Public Class ExpressionWithArguments
  Inherits PrimaryExpression

  ''' <summary>
  ''' Only read on the root node; the DocumentRuleSet property climbs to the root before using it.
  ''' </summary>
  Private mvarDocumentRuleSet As DocumentRuleSet
  Private mvarArguments As Arguments
  ''' <summary>
  ''' The parse cursor: the node that receives the next parsed piece. Only the root's value is used,
  ''' and the rule-set constructor starts it at the root itself.
  ''' </summary>
  Private mvarCurrentArgument As ExpressionWithArguments


  Public Overrides Function Copy() As Expression
    Dim myReturn As ExpressionWithArguments
    ' The copy is built with the runtime type's parameterless constructor, so it starts with its
    ' own empty Rules and no rule set of its own. Only the argument tree is deep-copied.
    myReturn = Activator.CreateInstance(Me.GetType)
    Dim MyArgument As Expression
    For Each Argument As Expression In Me.Arguments
      MyArgument = Argument.Copy
      MyArgument.ParentExpression = Me
      myReturn.Arguments.Add(MyArgument)
    Next
    Return myReturn
  End Function


  ''' <summary>
  ''' Set by Cancel and tested at the top of each GetArguments iteration, so a parse stops between
  ''' tokens rather than mid-token.
  ''' </summary>
  Private mvarCancel As Boolean
  Public Sub Cancel()
    mvarCancel = True
  End Sub

  Friend ReadOnly Property Canceled() As Boolean
    Get
      Return mvarCancel
    End Get
  End Property

  Public Sub New()
    m_New()
  End Sub

  Public Sub New(ByVal RuleSet As DocumentRuleSet)
    mvarDocumentRuleSet = RuleSet
    ' The root starts as its own cursor, so top-level tokens land in its Arguments.
    mvarCurrentArgument = Me
    m_New()
  End Sub

  Private Sub m_New()
    ' Every constructor goes through here, so Arguments is never Nothing.
    mvarArguments = New Arguments(Me)
  End Sub

  Public Property Rules() As System.Collections.Generic.List(Of Rule)
    Get
      Return mvarRules
    End Get
    Set(ByVal value As System.Collections.Generic.List(Of Rule))
      mvarRules = value
    End Set
  End Property

  Private mvarRules As New System.Collections.Generic.List(Of Rule)

  Public Overrides Function CheckRules() As Boolean
    Return CheckRulesOfExpressionWithArguments(Me)
  End Function
  ''' <summary>
  ''' Walks the arguments and rules together, skipping non-primary arguments such as spaces. For
  ''' each primary argument it tries the current rule and any optional rules after it. A rule
  ''' matches if one of its prototype expressions has the same type name, and a parameter matches
  ''' any such prototype. Otherwise a prototype with non-empty text must equal the argument
  ''' case-insensitively, and one with empty text matches on type alone. Example: with rules
  ''' [keyword FROM, required; word, optional] and arguments "from x", "from" matches rule 0 and "x"
  ''' matches rule 1.
  ''' </summary>
  Public Shared Function CheckRulesOfExpressionWithArguments(ByVal Expression As ExpressionWithArguments) As Boolean
    Dim myReturn As Boolean = True
    Dim RuleCount As Integer = Expression.Rules.Count
    Dim RuleIndex As Integer = 0
    Dim ErrorOccured As Boolean = False
    For Each Argument As Expression In Expression.Arguments
      If TypeOf Argument Is PrimaryExpression Then
        ' More primary arguments than rules: the extra argument is reported as invalid.
        If RuleCount > RuleIndex Then
          Dim myOk As Boolean = False
          ' Retries the same argument against later rules only while the rules it skips are
          ' optional.
          Do While RuleCount >= RuleIndex + 1
            For Each myRule As Expression In Expression.Rules(RuleIndex)
              If Argument.GetType.Name = myRule.GetType.Name Then
                If TypeOf Argument Is ParameterExpression Then
                  myOk = True
                  Exit For
                ElseIf myRule.Expression <> "" Then
                  If Argument.Expression.ToLower = myRule.Expression.ToLower Then
                    myOk = True
                    Exit For
                  End If
                Else
                  myOk = True
                  Exit For
                End If
              End If
            Next
            If myOk Then
              ' argument recognized
              Expression.OnRuleOk(RuleIndex, Argument)
              ' GotoRule -1 means advance to the next rule. Any other value jumps back or forward
              ' and marks the target optional unless MakeNextNecessary is set. This lets a
              ' repeated list such as "a, b, c" loop over the same rules.
              If Expression.Rules(RuleIndex).GotoRule = -1 Then
                RuleIndex += 1
              Else
                Expression.Rules(Expression.Rules(RuleIndex).GotoRule).IsOptional = Not Expression.Rules(RuleIndex).MakeNextNecessary
                RuleIndex = Expression.Rules(RuleIndex).GotoRule
              End If
              ' A matched argument is checked against its own rules recursively, so errors deep in
              ' the tree also make the result False.
              myReturn = myReturn And Argument.CheckRules
              Exit Do
            ElseIf Expression.Rules(RuleIndex).IsOptional Then
              RuleIndex += 1
              If RuleIndex >= RuleCount Then
                Expression.DocumentRuleSet.Messages.Add(New ErrorInvalidExpression(Argument.Expression, Expression.Rules(RuleIndex - 1).RuleName, Argument.Start + 1, Mid(Expression.Expression, Argument.Start + 1, 100), Argument))
                ErrorOccured = True
              End If
            Else
              Expression.DocumentRuleSet.Messages.Add(New ErrorInvalidExpression(Argument.Expression, Expression.Rules(RuleIndex).RuleName, Argument.Start + 1, Mid(Expression.Expression, Argument.Start + 1, 100), Argument))
              ErrorOccured = True
              RuleIndex += 1
              myReturn = False
              ' A required rule failed; Exit For leaves the argument loop, so no further arguments
              ' of this node are checked.
              Exit For
            End If
            If RuleCount < RuleIndex + 1 Then
              Exit Do
            End If
          Loop
          ' False here also covers the case where the optional rules ran out without a match.
          myReturn = myReturn And myOk
        Else
          Expression.DocumentRuleSet.Messages.Add(New ErrorInvalidExpression(Argument.Expression, Argument.Start + 1, Argument.Expression, Argument))
          ErrorOccured = True
        End If
      End If
    Next
    ' Leftover rules after the last argument must all be optional. Only the first missing required
    ' rule is reported, at the position just past this node's text, because ErrorOccured ends the
    ' loop.
    Do While RuleIndex < RuleCount And Not ErrorOccured
      If Not Expression.Rules(RuleIndex).IsOptional Then
        Expression.DocumentRuleSet.Messages.Add(New ErrorExpressionIsMissing(Expression.Rules(RuleIndex).RuleName, Expression.Start + 1 + Expression.Expression.Length, "", Expression))
        ErrorOccured = True
        myReturn = False
      End If
      RuleIndex += 1
    Loop
    Return myReturn
  End Function

  ''' <summary>
  ''' Returns the argument after Child. If Child is last, it asks the parent for the argument after
  ''' this node, so the search climbs outward until a following sibling is found or the root is
  ''' passed.
  ''' </summary>
  Default Friend ReadOnly Property NextOfChild(ByVal Child As Expression) As Expression
    Get
      If mvarArguments.IndexOf(Child) < Me.Arguments.Count - 1 Then
        Return mvarArguments(Child.Index + 1)
      Else
        If ParentExpression Is Nothing Then
          Return Nothing
        Else
          Return ParentExpression(Me)
        End If
      End If
    End Get
  End Property

  Public Overridable ReadOnly Property Arguments() As Arguments
    Get
      Arguments = mvarArguments
    End Get
  End Property

  ''' <summary>
  ''' The text is rebuilt from the arguments each time, so after parsing it reproduces the scanned
  ''' input, spaces and comments included. The setter only reaches the base class and does not
  ''' change what this getter returns.
  ''' </summary>
  Public Overrides Property Expression() As String
    Get
      Dim myReturn As String = ""
      For Each Argument As Expression In mvarArguments
        myReturn &= Argument.Expression
      Next
      Return myReturn
    End Get
    Set(ByVal value As String)
      MyBase.Expression = value
    End Set
  End Property

  Public ReadOnly Property DocumentRuleSet() As DocumentRuleSet
    Get
      If ParentExpression Is Nothing Then
        Return mvarDocumentRuleSet
      Else
        Return ParentExpression.DocumentRuleSet
      End If
    End Get
  End Property

  Friend ReadOnly Property Root() As ExpressionWithArguments
    Get
      If ParentExpression Is Nothing Then
        Return Me
      Else
        Return ParentExpression.Root
      End If
    End Get
  End Property

  ''' <summary>
  ''' Hook that places a parsed piece; derived types can override it to react to each argument. The
  ''' base version just appends.
  ''' </summary>
  Friend Overridable Sub OnArgument(ByVal Argument As Expression)
    Arguments.Add(Argument)
  End Sub

  ''' <summary>
  ''' Called by the rule check after each matched argument; its return value is not used there.
  ''' </summary>
  Friend Overridable Function OnRuleOk(ByVal RuleIndex As Integer, ByVal Expression As Expression) As Boolean
    Return True
  End Function

  Private Function IsMemberFunction(ByVal Argument As Expression) As Boolean
    If Argument Is Nothing Then
      Return False
    Else
      Return Argument.Expression = "&"
    End If
  End Function

  ''' <summary>
  ''' Reads and writes always go to the root, so moving the cursor from any node moves it for the
  ''' whole tree.
  ''' </summary>
  Friend Property CurrentArgument() As ExpressionWithArguments
    Get
      If ParentExpression Is Nothing Then
        Return mvarCurrentArgument
      Else
        Return ParentExpression.CurrentArgument
      End If
    End Get
    Set(ByVal value As ExpressionWithArguments)
      If ParentExpression Is Nothing Then
        mvarCurrentArgument = value
      Else
        ParentExpression.CurrentArgument = value
      End If
    End Set
  End Property


  ''' <summary>
  ''' Erstellt die Parameterliste für Aufruf
  ''' </summary>
  ''' <param name="CharIndex">Position von dem die Parameter ermittelt werden</param>
  ''' <returns>Position nach der Parameterliste</returns>
  Function GetArguments(ByVal CharIndex As Integer, ByVal Expression As String) As Integer
    ' CharIndex is 1-based throughout, matching Mid; Expression(CharIndex - 1) reads the same
    ' character by 0-based index.
    Dim Separated As Boolean
    Dim mvarArgument As Expression
    Dim Sequence As SequenceDeclaration = Nothing
    ' Remembers an open quote-started function, so a later quote closes it instead of starting a
    ' new quoted sequence.
    Dim quotedFunction As QuotedFunctionExpression = Nothing

    Do While CharIndex <= Expression.Length
      If mvarCancel Then Exit Do
      Dim myChar As Char = Expression(CharIndex - 1)
      Dim Start As Integer
      Dim Linked As Boolean
      ' An at sign begins a word run just like a letter; Start is reset to CharIndex below, so the
      ' stored parameter text keeps its at sign.
      If myChar = "@" Then
        Linked = True
        Start = CharIndex + 1
      Else
        Linked = DocumentRuleSet.IsAlphaNumeric(myChar)
      End If
      Separated = False
      If Linked Then
        Start = CharIndex
        ' Afterwards CharIndex points just past the word, so Mid(Expression, Start, CharIndex -
        ' Start) is the word itself.
        Do While Linked And CharIndex <= Expression.Length
          CharIndex += 1
          If CharIndex <= Expression.Length Then
            myChar = Mid(Expression, CharIndex, 1)(0)
            Linked = DocumentRuleSet.IsAlphaNumeric(Mid(Expression, CharIndex, 1))
          End If
        Loop
        If Mid(Expression, Start, 1) = "@" Then ' parameter
          Dim Word As New ParameterExpression(Mid(Expression, Start, CharIndex - Start))
          CurrentArgument.OnArgument(Word)
        ElseIf DocumentRuleSet.SequenceDeclarations.Contains(Mid(Expression, Start, CharIndex - Start)) Then
          Sequence = DocumentRuleSet.SequenceDeclarations.Item(Mid(Expression, Start, CharIndex - Start))
          Dim mySequenceExpression As Expression
          Dim mvarBracketCharIndex As Integer

          mySequenceExpression = New CommentaryExpression("")
          mvarBracketCharIndex = m_FindSequenceEnd(mySequenceExpression, Sequence, Expression, CharIndex - Sequence.StartTag.Length)
          mySequenceExpression.Expression = Mid(Expression, CharIndex - Sequence.StartTag.Length, mvarBracketCharIndex - CharIndex + Sequence.StartTag.Length)
          CurrentArgument.OnArgument(mySequenceExpression)
          CharIndex = mvarBracketCharIndex
        ElseIf DocumentRuleSet.Operators2Functions.Contains(Mid(Expression, Start, CharIndex - Start)) Then
          Dim myOperator As Operator2Function = DocumentRuleSet.Operators2Functions.Item(Mid(Expression, Start, CharIndex - Start))
          mvarArgument = New OperatorExpression(Mid(Expression, Start, CharIndex - Start), myOperator.IsUnary)
          CurrentArgument.OnArgument(mvarArgument)
          myOperator.Occurance.Add(mvarArgument)
        Else
          ' Right after a member separator the next word is a member name, not a keyword. Continue
          ' Do skips the keyword handler; CharIndex is already past the word.
          If TypeOf CurrentArgument Is MemberExpression Then
            If DirectCast(CurrentArgument, MemberExpression).WordExpected Then
              CurrentArgument.OnArgument(New WordExpression(Mid(Expression, Start, CharIndex - Start)))
              Continue Do
            End If
          End If
          ' The keyword handler builds whatever node the word needs and returns the position to
          ' continue from.
          CharIndex = DocumentRuleSet.HandleKeywordArgument(CurrentArgument, Mid(Expression, Start, CharIndex - Start), Expression, CharIndex)
        End If
      ElseIf myChar = "," Then
        CharIndex = DocumentRuleSet.HandleKeywordArgument(CurrentArgument, ",", Expression, CharIndex)
      ElseIf myChar = ")" Or myChar = "}" Or myChar = "'" And Not quotedFunction Is Nothing Then
        Dim theStackSequence As SequenceDeclaration
        theStackSequence = DocumentRuleSet.GetSequenceFromEndTag(myChar)

        If DocumentRuleSet.Stack.Count > 0 Then
          Dim theStackEntry As StackEntry
          theStackEntry = DocumentRuleSet.Stack.Peek
          ' Only a closer for the innermost open sequence can pop the stack; any other closer is
          ' kept as a bracket node and reported.
          If theStackSequence.StartTag = theStackEntry.StartTag Then
            theStackEntry = DocumentRuleSet.Stack.Pop
            Dim myExpression As Expression
            myExpression = CurrentArgument
            ' The stack entry holds the opening bracket, whose parent is the function it opened.
            ' The walk checks that this function is the cursor or one of its ancestors.
            Do Until myExpression Is theStackEntry.Argument.ParentExpression Or myExpression Is Nothing
              myExpression = myExpression.ParentExpression
            Loop
            ' The function is not above the cursor: the closer sits in a different block, so it is
            ' kept as a plain bracket and both the unclosed opener and the misplaced closer are
            ' reported.
            If myExpression Is Nothing Then
              Dim IllegalBracket As Expression
              IllegalBracket = New BracketExpression(myChar)
              CurrentArgument.OnArgument(IllegalBracket)
              DocumentRuleSet.Messages.Add(New ErrorUnclosedSequence("bracket", theStackEntry.StartTag, theStackEntry.Argument.Start + 1, Mid(Expression, theStackEntry.Argument.Start + 1, 100), IllegalBracket))
              DocumentRuleSet.Messages.Add(New ErrorSequenceClosedInInvalidBlock(theStackEntry.StartTag, CharIndex + 1, Mid(Expression, Me.Start + 1, 100), IllegalBracket))
              CharIndex += 1
            Else
              ' The closing bracket joins the function that holds the opening one, and the cursor
              ' moves to that function's parent so later tokens follow the call.
              theStackEntry.Argument.ParentExpression.OnArgument(New BracketExpression(myChar))
              If myChar = "'" Then
                quotedFunction = Nothing
              End If
              CurrentArgument = theStackEntry.Argument.ParentExpression.ParentExpression
              CharIndex += 1
            End If
          Else
            Dim EndTagBracket As Expression
            EndTagBracket = New BracketExpression(myChar)
            CurrentArgument.OnArgument(EndTagBracket)
            DocumentRuleSet.Messages.Add(New ErrorSequenceEndWithoutSequenceStart(myChar, CharIndex, Mid(Expression, CharIndex + 1, 100), EndTagBracket))
            CharIndex += 1
          End If
        Else
          ' With an empty stack the stray closer is stored as a word node rather than a bracket,
          ' and reported.
          Dim EndTagBracket As Expression
          EndTagBracket = New WordExpression(myChar)
          CurrentArgument.OnArgument(EndTagBracket)
          DocumentRuleSet.Messages.Add(New ErrorSequenceEndWithoutSequenceStart(myChar, CharIndex, Mid(Expression, CharIndex + 1, 100), EndTagBracket))
          CharIndex += 1
        End If
      ElseIf myChar = " " Or myChar = vbTab Or myChar = vbCr Or myChar = vbLf Then
        Start = CharIndex
        CharIndex += 1
        ' A run of spaces, tabs and line feeds becomes one space node. A carriage return is only
        ' taken as the first character of a run, so CR LF starts a new run at the CR.
        Do While Mid(Expression, CharIndex, 1) = " " Or Mid(Expression, CharIndex, 1) = vbTab Or Mid(Expression, CharIndex, 1) = vbLf
          CharIndex += 1
        Loop
        CurrentArgument.OnArgument(New SpaceExpression(Mid(Expression, Start, CharIndex - Start)))
      ElseIf myChar = "." Then
        Dim myMemberExpression As MemberExpression
        Dim myExpression As ExpressionWithArguments
        Dim mySeparatorExpression As Expression
        Dim myIndex As Integer = 1

        myExpression = CurrentArgument
        mySeparatorExpression = New MemberSeparatorExpression(myChar)
        ' Inside a member chain, each further dot is appended to the same member node.
        If TypeOf myExpression Is MemberExpression Then
          myExpression.OnArgument(mySeparatorExpression)
        Else

          If myExpression.Arguments.Count > 0 Then
            mvarArgument = myExpression.Arguments(myExpression.Arguments.Count - 1)
            ' Skips trailing secondary pieces such as spaces to find the expression before the
            ' dot, but stops at the first argument.
            Do While TypeOf mvarArgument Is SecondaryExpression And myIndex < myExpression.Arguments.Count
              myIndex += 1
              mvarArgument = myExpression.Arguments(myExpression.Arguments.Count - myIndex)
            Loop
            If TypeOf mvarArgument Is WordExpression Or TypeOf mvarArgument Is FunctionExpression Then
              ' member expression erstellen
              myMemberExpression = New MemberExpression
              Dim myIndexOfMember As Integer = myExpression.Arguments.IndexOf(mvarArgument)
              ' Moves the found expression and every piece after it into the new member node.
              ' Removing at the same index works because the list closes up after each removal.
              ' Example: [word "a", space] followed by "." becomes one member [word "a", space,
              ' "."].
              For Start = myIndexOfMember To myExpression.Arguments.Count - 1
                myMemberExpression.OnArgument(myExpression.Arguments.Item(myIndexOfMember))
                myExpression.Arguments.RemoveAt(myIndexOfMember)
              Next
              myExpression.OnArgument(myMemberExpression)
              myMemberExpression.OnArgument(mySeparatorExpression)
              ' The cursor moves into the member, so the word after the dot is read as a member
              ' name.
              CurrentArgument = myMemberExpression
            Else
              myExpression.OnArgument(mySeparatorExpression)
              DocumentRuleSet.Messages.Add(New ErrorInvalidExpression(myChar, CharIndex, Mid(Expression, CharIndex, 100), mySeparatorExpression))
            End If
          Else
            myExpression.OnArgument(mySeparatorExpression)
            DocumentRuleSet.Messages.Add(New ErrorInvalidExpression(myChar, CharIndex, Mid(Expression, CharIndex, 100), mySeparatorExpression))
          End If
        End If
        CharIndex += 1
      Else
        Dim IsSequnce As Boolean = False
        ' Start tags are tried in declaration order from index 1, and the first whose text matches
        ' at this position wins.
        For Start = 1 To DocumentRuleSet.SequenceDeclarations.Count
          Sequence = DocumentRuleSet.SequenceDeclarations.Item(Start)
          If Mid(Expression, CharIndex, Sequence.StartTag.Length) = Sequence.StartTag Then
            IsSequnce = True
            Exit For
          End If
        Next
        If IsSequnce Then
          ' With And binding tighter than Or, a parenthesis or brace always opens a function. A
          ' quote only does so when no quoted function is open and the cursor is a
          ' WithBaseExpression.
          If Sequence.StartTag = "(" Or Sequence.StartTag = "{" Or Sequence.StartTag = "'" And quotedFunction Is Nothing And TypeOf CurrentArgument Is WithBaseExpression Then
            Dim ArgumentExpression As Expression = Nothing
            ' Finds the last primary argument. Only a word or member right before the bracket
            ' becomes the function's name, and Start keeps its index for the move below.
            For Start = CurrentArgument.Arguments.Count - 1 To 0 Step -1
              If TypeOf CurrentArgument.Arguments.Item(Start) Is PrimaryExpression Then
                If TypeOf CurrentArgument.Arguments.Item(Start) Is WordExpression Or TypeOf CurrentArgument.Arguments.Item(Start) Is MemberExpression Then
                  ArgumentExpression = CurrentArgument.Arguments.Item(Start)
                End If
                Exit For
              End If
            Next
            Dim myFunction As FunctionExpression
            ' Without a name, the bracket character picks the function type: a brace gives a set
            ' function, a quote a quoted function, anything else a plain one. A named call is
            ' always a plain function.
            If ArgumentExpression Is Nothing Then
              If myChar = "{" Then
                myFunction = New SetFunctionExpression()
              ElseIf myChar = "'" Then
                quotedFunction = New QuotedFunctionExpression()
                myFunction = quotedFunction
              Else
                myFunction = New FunctionExpression
              End If

            Else
              myFunction = New FunctionExpression
              ' The name and everything after it, such as spaces, move into the function; they are
              ' then removed from the cursor's list.
              For Start = Start To CurrentArgument.Arguments.Count - 1
                mvarArgument = CurrentArgument.Arguments.Item(Start)
                myFunction.OnArgument(mvarArgument)
              Next
              For Each Argument As Expression In myFunction.Arguments
                CurrentArgument.Arguments.Remove(Argument)
              Next
            End If
            Dim Bracket As New BracketExpression(Sequence.StartTag)
            myFunction.OnArgument(Bracket)
            CurrentArgument.OnArgument(myFunction)
            ' The stack entry keeps the bracket itself, so the closer can reach the function
            ' through the bracket's parent.
            DocumentRuleSet.Stack.Push(New StackEntry(Sequence.StartTag, Bracket))
            CurrentArgument = myFunction
            CharIndex += 1
          Else
            Dim mySequenceExpression As Expression
            Dim mvarBracketCharIndex As Integer
            ' Any other sequence is read in one piece up to its end tag, and its node type follows
            ' the start tag: comment, string, quoted text, or a word for the rest.
            If Sequence.StartTag = "/*" Or Sequence.StartTag = "--" Or Sequence.StartTag = "//" Or Sequence.StartTag = "REM" Then
              mySequenceExpression = New CommentaryExpression("")
            ElseIf Sequence.StartTag = """" Then
              mySequenceExpression = New StringExpression
            ElseIf Sequence.StartTag = "'" Then
              mySequenceExpression = New QuotedExpression
            Else
              mySequenceExpression = New WordExpression("")
            End If

            ' m_FindSequenceEnd returns the position just past the end tag, so the slice below
            ' includes both tags.
            mvarBracketCharIndex = m_FindSequenceEnd(mySequenceExpression, Sequence, Expression, CharIndex)
            mySequenceExpression.Expression = Mid(Expression, CharIndex, mvarBracketCharIndex - CharIndex)
            If TypeOf mySequenceExpression Is WordExpression Then
              Dim mySequenceExpressionBefore As ExpressionWithArguments
              mySequenceExpressionBefore = CurrentArgument
              If mySequenceExpressionBefore.Arguments.Count > 0 Then
                Dim lastArgument As Expression
                lastArgument = mySequenceExpressionBefore.Arguments.Item(mySequenceExpressionBefore.Arguments.Count - 1)
                ' A bracketed or other word-type sequence right after a member chain joins that
                ' chain, so a member name can be written as a sequence.
                If TypeOf lastArgument Is MemberExpression Then
                  Dim lastMember As MemberExpression
                  lastMember = lastArgument
                  lastMember.OnArgument(mySequenceExpression)
                Else
                  mySequenceExpressionBefore.OnArgument(mySequenceExpression)
                End If
              Else
                mySequenceExpressionBefore.OnArgument(mySequenceExpression)
              End If
            Else
              CurrentArgument.OnArgument(mySequenceExpression)
            End If
            CharIndex = mvarBracketCharIndex
          End If
        ElseIf DocumentRuleSet.Operators2Functions.Contains(myChar) Then
          Dim myOperator As Operator2Function
          ' A two-character operator is preferred over its first character. The extra CharIndex
          ' step here plus the common one below skips both characters.
          If DocumentRuleSet.Operators2Functions.Contains(Mid(Expression, CharIndex, 2)) Then
            myOperator = DocumentRuleSet.Operators2Functions.Item(Mid(Expression, CharIndex, 2))
            mvarArgument = New OperatorExpression(Mid(Expression, CharIndex, 2), myOperator.IsUnary)
            CharIndex += 1
          Else
            myOperator = DocumentRuleSet.Operators2Functions.Item(myChar)
            mvarArgument = New OperatorExpression(myChar, myOperator.IsUnary)
          End If
          CurrentArgument.OnArgument(mvarArgument)
          myOperator.Occurance.Add(mvarArgument)
          CharIndex += 1
        Else
          ' Any other character is kept as an invalid-character node so the tree still reproduces
          ' the text, and it is reported.
          mvarArgument = New InvalidCharacterExpression(Mid(Expression, CharIndex, 1))
          CurrentArgument.OnArgument(mvarArgument)
          DocumentRuleSet.Messages.Add(New ErrorInvalidCharacter(Mid(Expression, CharIndex, 1), CharIndex, Mid(Expression, CharIndex + 1, 100), mvarArgument))
          CharIndex += 1
        End If
      End If
    Loop
    ' The loop ends at the end of the text or on cancel; the returned position is just past the
    ' last character read.
    Return CharIndex
  End Function

  ''' <summary>
  ''' Searches left of the operator for the nearest primary argument, skipping spaces and other
  ''' secondary pieces. If none is found it falls back to the first argument.
  ''' </summary>
  Friend Function FindLeftOperand(ByVal OperatorIndex As Integer) As Expression
    Dim Index As Integer
    For Index = OperatorIndex - 1 To 0 Step -1
      If (TypeOf mvarArguments.Item(Index) Is PrimaryExpression) Then
        Return mvarArguments.Item(Index)
      End If
    Next
    Return mvarArguments.Item(0)
  End Function

  ''' <summary>
  ''' Mirror of FindLeftOperand: the nearest primary argument to the right, or the last argument if
  ''' none is found.
  ''' </summary>
  Friend Function FindRightOperand(ByVal OperatorIndex As Integer) As Expression
    Dim Index As Integer
    For Index = OperatorIndex + 1 To mvarArguments.Count - 1
      If (TypeOf mvarArguments.Item(Index) Is PrimaryExpression) Then
        Return mvarArguments.Item(Index)
      End If
    Next
    Return mvarArguments.Item(mvarArguments.Count - 1)
  End Function

  ''' <summary>
  ''' Scans from Start, the position of the start tag, and returns the 1-based position just past
  ''' the matching end tag, or just past the text if none is found. Unclosed sequences are reported
  ''' unless they are line comments, which may run to the end of the text.
  ''' </summary>
  Private Function m_FindSequenceEnd(ByVal MyExpression As GarroTix.CP3.Expressions.Expression, ByVal Sequence As SequenceDeclaration, ByVal Expression As String, ByVal Start As Integer) As Integer
    Dim Level As Integer = 1
    Dim Index As Integer

    Index = Start + Sequence.StartTag.Length
    Dim SequenceKind As String
    Select Case Sequence.StartTag
      ' SequenceKind is only used as the label in error messages.
      Case "/*", "--", "//", "REM" : SequenceKind = "commentary"
      Case "'" : SequenceKind = "quotation"
      Case "[", """" : SequenceKind = "identifier"
      Case Else : SequenceKind = "bracket"
    End Select
    ' A line comment may end with the text. The tag's case depends on the rule set: "rem" or "REM".
    Dim LineComment As Boolean = (Sequence.StartTag = "//" Or Sequence.StartTag = "--" Or UCase(Sequence.StartTag) = "REM")
    ' The text ends right after the start tag, so nothing can close the sequence.
    If Index > Expression.Length Then
      If Not LineComment Then
        DocumentRuleSet.Messages.Add(New ErrorUnclosedSequence(SequenceKind, Sequence.StartTag, Start + Sequence.StartTag.Length, Mid(Expression, Start + Sequence.StartTag.Length, 100), MyExpression))
      End If
    End If
    ' In a bracketed identifier a doubled closing bracket stands for a literal one. Example:
    ' "[a]]b]" from Start 1 goes 2, 3, then skips to 5 on the pair, then 6, and returns 7, so the
    ' slice is the whole text.
    If Sequence.StartTag = "[" Then
      Dim myReady As Boolean = False
      Do While Index <= Expression.Length
        If Expression.Substring(Index - 1, 1) = "]" Then
          If Expression.Length > Index AndAlso Expression.Substring(Index - 1, 2) = "]]" Then
            Index += 2
          Else
            Index += 1
            myReady = True
            Exit Do
          End If
        Else
          Index += 1
        End If
      Loop
      If Not myReady Then
        DocumentRuleSet.Messages.Add(New ErrorUnclosedSequence(SequenceKind, Sequence.StartTag, Start + Sequence.StartTag.Length, Mid(Expression, Start + Sequence.StartTag.Length, 100), MyExpression))
      End If
    Else
      Do While Level <> 0 And Index <= Expression.Length
        If Sequence.NestingBehaviour = GarroTix.CP3.Expressions.SequenceDeclaration.NestingBehaviourEnum.Stack Then
          If Mid(Expression, Index, Sequence.StartTag.Length) = Sequence.StartTag Then
            Level += 1
            Index += Sequence.StartTag.Length - 1
          End If
        ElseIf Sequence.NestingBehaviour = GarroTix.CP3.Expressions.SequenceDeclaration.NestingBehaviourEnum.RaiseError Then
          If Mid(Expression, Index, Sequence.StartTag.Length) = Sequence.StartTag Then
            DocumentRuleSet.Messages.Add(New ErrorUnclosedSequence(SequenceKind, Sequence.StartTag, Start + Sequence.StartTag.Length, Mid(Expression, Start + Sequence.StartTag.Length, 100), MyExpression))
          End If
        End If
        If Mid(Expression, Index, Sequence.EndTag.Length) = Sequence.EndTag Then
          Level -= 1
          Index += Sequence.EndTag.Length - 1
        End If
        Index += 1
        ' The same unclosed error is raised here, at Start rather than just past the tag, when the
        ' text runs out inside the sequence.
        If (Index > Expression.Length) And (Level > 0) And Not LineComment Then
          DocumentRuleSet.Messages.Add(New ErrorUnclosedSequence(SequenceKind, Sequence.StartTag, Start, Mid(Expression, Start + Sequence.StartTag.Length, 100), MyExpression))
        End If
      Loop
    End If
    Return Index
  End Function

  Public Shared Function TryParse(ByVal t As System.Type, ByVal expressionText As String) As Expression
    ' A throwaway root with its own fresh rule set is used, so messages from other parses cannot
    ' affect this one.
    Dim temp As New ExpressionWithArguments(New MDXDocumentRuleSet)
    Dim r As New Rule(t.Name, False, -1, False)
    r.Add(Activator.CreateInstance(t))
    temp.Rules.Add(r)
    ' The parse builds the tree; operators are then turned into function nodes before errors are
    ' checked.
    temp.GetArguments(1, expressionText)
    temp.DocumentRuleSet.ConvertOperators2Functions()
    ' Only the first error's message is passed on in the exception.
    If temp.DocumentRuleSet.Errors.Count > 0 Then
      Throw New System.Exception(temp.DocumentRuleSet.Errors(0).Message)
    End If
    ' Returns the first top-level primary argument of the parse, skipping leading spaces and
    ' comments.
    For Each item In temp.Arguments
      If TypeOf item Is PrimaryExpression Then
        Return item
      End If
    Next
    Throw New System.Exception("Invalid type")
  End Function

  Public Shared Function TryParse2(ByVal t As System.Type, ByVal expressionText As String) As Expression
    Dim temp As ExpressionWithArguments
    ' The type itself is the root here, so it needs a constructor taking a DocumentRuleSet and
    ' supplies its own rules to CheckRules.
    temp = Activator.CreateInstance(t, New MDXDocumentRuleSet)
    temp.GetArguments(1, expressionText)
    temp.DocumentRuleSet.ConvertOperators2Functions()
    ' Unlike TryParse, the rules are checked, so rule failures also end in the exception below.
    temp.CheckRules()
    If temp.DocumentRuleSet.Errors.Count > 0 Then
      Throw New System.Exception(temp.DocumentRuleSet.Errors(0).Message)
    End If
    Return temp
  End Function

End Class
