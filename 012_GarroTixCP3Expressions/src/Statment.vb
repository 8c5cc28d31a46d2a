Public Class MemberNameExpression
    Private mvarExpression As Expression

    Public Sub New(ByVal Expression As Expression)
        mvarExpression = Expression
    End Sub

    ''' <summary>
    ''' Takes the first word of a multi-word member name without brackets. A one-word name, or
    ''' any expression that is not a MemberExpression, counts as measures.
    ''' </summary>
    Public ReadOnly Property Hierarchy() As String
        Get
            If TypeOf mvarExpression Is MemberExpression Then
                If DirectCast(mvarExpression, MemberExpression).Words.Count > 1 Then
                    Dim mcolHierarchy As Expression = DirectCast(mvarExpression, MemberExpression).Words(0)
                    Dim lstrHierarchy As String
                    ' Brackets are stripped. "[Time]" has length 6, so Mid from 2 for 4 gives
                    ' "Time". A lone opening bracket, as in "[Time", gives Mid from 2 for 4,
                    ' which is also "Time".
                    If Left(mcolHierarchy.Expression, 1) = "[" Then
                        If Right(mcolHierarchy.Expression, 1) = "]" Then
                            lstrHierarchy = Mid(mcolHierarchy.Expression, 2, mcolHierarchy.Expression.Length - 2)
                        Else
                            lstrHierarchy = Mid(mcolHierarchy.Expression, 2, mcolHierarchy.Expression.Length - 1)
                        End If
                    Else
                        lstrHierarchy = mcolHierarchy.Expression
                    End If
                    ' measureslevel is the level name that Level returns for two-word names;
                    ' as a first word it is read as the measures hierarchy. The compare
                    ' ignores case, but the returned name keeps its case.
                    If lstrHierarchy.ToLower = "measureslevel" Then Return "measures" Else Return lstrHierarchy
                Else
                    Return "measures"
                End If
            Else
                Return "measures"
            End If
        End Get
    End Property

    ''' <summary>
    ''' Only a three-word name has its own level, the middle word with brackets stripped. Two
    ''' words, one word, four or more words, or other expressions all give measureslevel.
    ''' </summary>
    Public ReadOnly Property Level() As String
        Get
            If TypeOf mvarExpression Is MemberExpression Then
                If DirectCast(mvarExpression, MemberExpression).Words.Count = 2 Then
                    Return "measureslevel"
                ElseIf DirectCast(mvarExpression, MemberExpression).Words.Count = 3 Then
                    Dim mcolLevel As Expression = DirectCast(mvarExpression, MemberExpression).Words(1)
                    Dim lstrLevel As String
                    If Left(mcolLevel.Expression, 1) = "[" Then
                        If Right(mcolLevel.Expression, 1) = "]" Then
                            lstrLevel = Mid(mcolLevel.Expression, 2, mcolLevel.Expression.Length - 2)
                        Else
                            lstrLevel = Mid(mcolLevel.Expression, 2, mcolLevel.Expression.Length - 1)
                        End If
                    Else
                        lstrLevel = mcolLevel.Expression
                    End If
                    Return lstrLevel
                Else
                    Return "measureslevel"
                End If
            Else
                Return "measureslevel"
            End If
        End Get
    End Property

    ''' <summary>
    ''' The member is the last word of a two- or three-word name; otherwise the whole expression
    ''' is used. Brackets are stripped by the same rule as in Hierarchy.
    ''' </summary>
    Public ReadOnly Property Name() As String
        Get
            Dim mcolMember As Expression
            If TypeOf mvarExpression Is MemberExpression Then
                If DirectCast(mvarExpression, MemberExpression).Words.Count = 3 Then
                    mcolMember = DirectCast(mvarExpression, MemberExpression).Words(2)
                ElseIf DirectCast(mvarExpression, MemberExpression).Words.Count = 2 Then
                    mcolMember = DirectCast(mvarExpression, MemberExpression).Words(1)
                Else
                    mcolMember = mvarExpression
                End If
            Else
                mcolMember = mvarExpression
            End If
            If Left(mcolMember.Expression, 1) = "[" Then
                If Right(mcolMember.Expression, 1) = "]" Then
                    Return Mid(mcolMember.Expression, 2, mcolMember.Expression.Length - 2)
                Else
                    Return Mid(mcolMember.Expression, 2, mcolMember.Expression.Length - 1)
                End If
            Else
                Return mcolMember.Expression
            End If
        End Get
    End Property

End Class

''' <summary>
''' Common base for WITH definitions. The OnArgument overrides test for this type to detect
''' where the next definition begins.
''' </summary>
Public MustInherit Class WithBaseExpression
    Inherits KeywordArgumentsExpression

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal RuleSet As DocumentRuleSet)
        MyBase.New(RuleSet)
    End Sub


End Class

Public Class WithMemberExpression
    Inherits WithBaseExpression

    Private mvarNameExpression As Expression
    Private mvarFormulaExpression As Expression
    ''' <summary>
    ''' Starts as an empty properties expression, so MemberPropertiesExpression is not Nothing
    ''' before rule 5 matches.
    ''' </summary>
    Private mvarMemberPropertiesExpression As WithPropertiesExpression = New WithPropertiesExpression

    Public Sub New()
        MyBase.New()

        m_InitRules()
    End Sub

    Public Sub New(ByVal DocumentRuleSet As DocumentRuleSet)
        MyBase.New(DocumentRuleSet)

        m_InitRules()
    End Sub

    Private Overloads Sub m_InitRules()

        Dim mobjRule As Rule

        mobjRule = New Rule("Calculated Keyword", True, 1, True)
        mobjRule.Add(New KeywordArgumentsExpression("calculated"))

        Rules.Add(mobjRule)

        mobjRule = New Rule("Member Keyword"): mobjRule.Add(New KeywordExpression("member"))
        Rules.Add(mobjRule)

        mobjRule = New Rule("Member Name")
        mobjRule.Add(New WordExpression)
        mobjRule.Add(New MemberExpression)
        Rules.Add(mobjRule)

        mobjRule = New Rule("As Keyword")
        mobjRule.Add(New KeywordArgumentsExpression("as"))
        Rules.Add(mobjRule)

        mobjRule = New Rule("Member Expression")
        mobjRule.Add(New WordExpression)
        mobjRule.Add(New QuotedFunctionExpression(True))
        mobjRule.Add(New MemberExpression(True))
        mobjRule.Add(New FunctionExpression(True))
        mobjRule.Add(New VirtualFunctionExpression(True))
        mobjRule.Add(New CaseExpression(True))
        mobjRule.Add(New StringExpression())
        mobjRule.Add(New AsExpression(True))
        mobjRule.Add(New ParameterExpression)
        Rules.Add(mobjRule)

        mobjRule = New Rule("Member properties", True)
        mobjRule.Add(New WithPropertiesExpression())
        Rules.Add(mobjRule)

    End Sub

    Friend Overloads Overrides Sub OnArgument(ByVal Argument As Expression)

        ' A WithBaseExpression marks the start of the next WITH definition. It is passed up to
        ' the parent, and the parent becomes current for the tokens that follow. Without a
        ' parent it is kept here.
        If TypeOf Argument Is WithBaseExpression Then

            CurrentArgument = ParentExpression
            If Not ParentExpression Is Nothing Then
                ParentExpression.OnArgument(Argument)
            Else
                MyBase.OnArgument(Argument)
            End If

        ElseIf TypeOf Argument Is DelimiterExpression Then
            'if the argument is a comma then create a new member properties expression
            'the properties argument is then seralised in to the new member properties expression
            'by this function
            Dim mobjMemberPropertiesExpression As WithPropertiesExpression = New WithPropertiesExpression
            ' The comma becomes the first argument of the new properties group, so each comma
            ' after the formula opens its own group.
            Me.Arguments.Add(mobjMemberPropertiesExpression)
            mobjMemberPropertiesExpression.OnArgument(Argument)

            'set the current argument to the new member properties expression that way the contents and tokens between the
            'calculated member and its properties are clean (ie if the argument is a comma preseted by white space and then
            'the first property then every thing in front of the first property is deleted. If the argument is a comment or
            '/r character then it is dropped and doesn't appear in the original expession but is picked up in the tokens
            'collection)
            CurrentArgument = mobjMemberPropertiesExpression

        ElseIf TypeOf Argument Is KeywordArgumentsExpression Then

            'if there is an 'as' then the function group everything after it 
            'into a member expression, this way a text expression (eg 'Axis 1') does not 
            'need to be quoted, if it is quoted then this code in not required. However it 
            'can also be used in an expression like "Axis 1" as [Axis Name]
            Dim mobjAsExpression As AsExpression = Nothing

            If Argument.Expression.ToLower = "as" Then

                Dim mobjArgument As Expression
                'if the current agruments is an 'as' then get all arguments that are present and then remove them from
                'this expression
                For Each mobjArgument In Me.Arguments
                    'if there is an as expression and the current argument is not an as (ie it is
                    'part of an expression) then add the current argument to the as expression
                    If Not mobjAsExpression Is Nothing Then mobjAsExpression.OnArgument(mobjArgument)

                    'if the argument is an 'as' and there is no an 'as, alias or as alias expression
                    'then create a new as expression

                    If TypeOf mobjArgument Is KeywordArgumentsExpression And _
                                mobjArgument.Expression.ToLower = "as" Then
                        ' Each earlier 'as' starts a fresh AsExpression, so only the arguments
                        ' after the last 'as' already held are collected. That 'as' itself
                        ' stays in this expression.
                        mobjAsExpression = New AsExpression(False)
                    End If

                Next

                ' With no earlier 'as' held, this one goes to the base class like any other
                ' argument.
                If mobjAsExpression Is Nothing Then
                    MyBase.OnArgument(Argument)
                Else

                    For Each mobjArgument In mobjAsExpression.Arguments
                        Me.Arguments.Remove(mobjArgument)
                    Next

                    ' The new 'as' is added after the collected arguments so the AsExpression
                    ' keeps source order. It then becomes current so the alias that follows
                    ' lands in it.
                    mobjAsExpression.OnArgument(Argument)
                    Me.Arguments.Add(mobjAsExpression)
                    CurrentArgument = mobjAsExpression
                End If
            Else
                MyBase.OnArgument(Argument)
            End If
        Else
            'if none of the above then call the base class to add the 
            'current expression to the argument
            MyBase.OnArgument(Argument)
        End If

    End Sub

    ''' <summary>
    ''' The cases follow the zero-based order in which m_InitRules adds rules: 2 is Member Name,
    ''' 4 is Member Expression and 5 is Member properties. Any reordering or inserted rule there
    ''' must be matched here.
    ''' </summary>
    Friend Overloads Overrides Function OnRuleOk(ByVal RuleIndex As Integer, ByVal Expression As Expression) As Boolean

        Select Case RuleIndex
            Case 2
                mvarNameExpression = Expression
            Case 4
                mvarFormulaExpression = Expression
            Case 5
                ' The field is typed WithPropertiesExpression, so this assignment converts at
                ' run time; the rule lists only a WithPropertiesExpression.
                mvarMemberPropertiesExpression = Expression
        End Select

        Return MyBase.OnRuleOk(RuleIndex, Expression)

    End Function

    Public Property NameExpression() As Expression
        Get
            Return mvarNameExpression
        End Get
        Set(ByVal Value As Expression)
            ' Requires a name already parsed. Its Index is used as its position in Arguments,
            ' so the new name takes the same place in the argument order.
            Dim lintIndex As Integer = mvarNameExpression.Index

            Me.Arguments.RemoveAt(lintIndex)
            Me.Arguments.Insert(lintIndex, Value)
            mvarNameExpression = Value

        End Set
    End Property

    ''' <summary>
    ''' Builds a new wrapper on each call, so it always reads the current name expression.
    ''' </summary>
    Friend ReadOnly Property Name() As MemberNameExpression
        Get
            Return New MemberNameExpression(mvarNameExpression)
        End Get
    End Property

    Public Property FormulaExpression() As Expression
        Get
            Return mvarFormulaExpression
        End Get
        Set(ByVal Value As Expression)
            ' Requires a formula already parsed. Its Index is used as its position in
            ' Arguments, so the replacement keeps the argument order.
            Dim lintIndex As Integer = mvarFormulaExpression.Index

            Me.Arguments.RemoveAt(lintIndex)
            Me.Arguments.Insert(lintIndex, Value)
            mvarFormulaExpression = Value

        End Set
    End Property

    Public ReadOnly Property MemberPropertiesExpression() As WithPropertiesExpression
        Get
            Return mvarMemberPropertiesExpression
        End Get
    End Property

End Class

Public Class WithSetExpression
    Inherits WithBaseExpression

    Private mvarNameExpression As Expression
    Private mvarFormulaExpression As Expression

    Public Sub New()
        MyBase.New()
        m_InitRules()
    End Sub

    Public Sub New(ByVal DocumentRuleSet As DocumentRuleSet)
        MyBase.New(DocumentRuleSet)
        m_InitRules()
    End Sub

    Private Overloads Sub m_InitRules()

        Dim mobjRule As Rule

        mobjRule = New Rule("set")
        mobjRule.Add(New KeywordExpression("set"))
        Rules.Add(mobjRule)

        mobjRule = New Rule("set name")
        mobjRule.Add(New WordExpression())
        Rules.Add(mobjRule)

        mobjRule = New Rule("as keyword")
        mobjRule.Add(New KeywordArgumentsExpression("as"))
        Rules.Add(mobjRule)

        mobjRule = New Rule("set expression")
        mobjRule.Add(New WordExpression)
        mobjRule.Add(New MemberExpression(True))
        mobjRule.Add(New QuotedFunctionExpression(True))
        mobjRule.Add(New FunctionExpression(True))
        mobjRule.Add(New SetFunctionExpression(True))
        mobjRule.Add(New CaseExpression(True))
        mobjRule.Add(New VirtualFunctionExpression(False, False))
        mobjRule.Add(New AsExpression(True))
        mobjRule.Add(New ParameterExpression)
        Rules.Add(mobjRule)

    End Sub

    ''' <summary>
    ''' The cases follow the zero-based rule order in m_InitRules: 1 is the set name and 3 is
    ''' the set expression.
    ''' </summary>
    Friend Overloads Overrides Function OnRuleOk(ByVal RuleIndex As Integer, ByVal Expression As Expression) As Boolean

        Select Case RuleIndex
            Case 1
                mvarNameExpression = Expression
            Case 3
                mvarFormulaExpression = Expression
        End Select

        Return MyBase.OnRuleOk(RuleIndex, Expression)

    End Function

    Public ReadOnly Property NameExpression() As Expression
        Get
            Return mvarNameExpression
        End Get
    End Property

    Friend ReadOnly Property Name() As MemberNameExpression
        Get
            Return New MemberNameExpression(mvarNameExpression)
        End Get
    End Property

    Public ReadOnly Property FormulaExpression() As Expression
        Get
            Return mvarFormulaExpression
        End Get
    End Property

    Friend Overloads Overrides Sub OnArgument(ByVal Argument As Expression)

        ' A WithBaseExpression starts the next WITH definition, so it goes to the parent,
        ' which becomes current. Without a parent it is kept here.
        If TypeOf Argument Is WithBaseExpression Then

            CurrentArgument = ParentExpression
            If Not ParentExpression Is Nothing Then
                ParentExpression.OnArgument(Argument)
            Else
                MyBase.OnArgument(Argument)
            End If

        ElseIf TypeOf Argument Is KeywordArgumentsExpression Then

            'if there is an 'as' then the function group everything after it 
            'into a member expression, this way a text expression (eg 'Axis 1') does not 
            'need to be quoted, if it is quoted then this code in not required. However it 
            'can also be used in an expression like "Axis 1" as [Axis Name]

            Dim mobjAsExpression As AsExpression = Nothing

            If Argument.Expression.ToLower = "as" Then

                Dim mobjArgument As Expression
                'if the current agruments is an 'as' then get all arguments that are present and then remove them from
                'this expression
                For Each mobjArgument In Me.Arguments
                    'if there is an as expression and the current argument is not an as (ie it is
                    'part of an expression) then add the current argument to the as expression
                    If Not mobjAsExpression Is Nothing Then mobjAsExpression.OnArgument(mobjArgument)

                    'if the argument is an 'as' and there is no an 'as, alias or as alias expression
                    'then create a new as expression

                    If TypeOf mobjArgument Is KeywordArgumentsExpression And _
                                mobjArgument.Expression.ToLower = "as" Then
                        ' Same grouping as in WithMemberExpression: only the arguments after
                        ' the last 'as' already held are collected.
                        mobjAsExpression = New AsExpression(False)
                    End If

                Next

                If mobjAsExpression Is Nothing Then
                    MyBase.OnArgument(Argument)
                Else

                    For Each mobjArgument In mobjAsExpression.Arguments
                        Me.Arguments.Remove(mobjArgument)
                    Next

                    ' The new 'as' follows the collected arguments so source order is kept,
                    ' and the AsExpression becomes current for the alias.
                    mobjAsExpression.OnArgument(Argument)
                    Me.Arguments.Add(mobjAsExpression)
                    CurrentArgument = mobjAsExpression
                End If
            Else
                MyBase.OnArgument(Argument)
            End If
        Else
            'if none of the above then call the base class to add the 
            'current expression to the argument
            MyBase.OnArgument(Argument)
        End If


    End Sub

End Class

''' <summary>
''' Function is only applicable to DMX query
''' </summary>
Public Class WithCacheExpression
    Inherits WithBaseExpression

    Private mvarCacheExpression As Expression

    Public Sub New()
        MyBase.New()
        m_InitRules()
    End Sub

    Public Sub New(ByVal DocumentRuleSet As DocumentRuleSet)
        MyBase.New(DocumentRuleSet)
        m_InitRules()
    End Sub

    Private Overloads Sub m_InitRules()

        Dim mobjRule As Rule

        mobjRule = New Rule("Cache keyword")
        mobjRule.Add(New KeywordExpression("cache"))
        Rules.Add(mobjRule)

        mobjRule = New Rule("As keyword")
        mobjRule.Add(New KeywordArgumentsExpression("as"))
        Rules.Add(mobjRule)

        mobjRule = New Rule("Cache expression")
        mobjRule.Add(New WordExpression)
        mobjRule.Add(New QuotedFunctionExpression(True))
        mobjRule.Add(New MemberExpression(True))
        mobjRule.Add(New FunctionExpression(True))
        mobjRule.Add(New VirtualFunctionExpression(True))
        mobjRule.Add(New ParameterExpression)
        Rules.Add(mobjRule)

    End Sub

    ''' <summary>
    ''' Rule 2 is the cache expression, the third rule added in m_InitRules.
    ''' </summary>
    Friend Overloads Overrides Function OnRuleOk(ByVal RuleIndex As Integer, ByVal Expression As Expression) As Boolean

        Select Case RuleIndex
            Case 2
                mvarCacheExpression = Expression
        End Select

        Return MyBase.OnRuleOk(RuleIndex, Expression)

    End Function

    Public ReadOnly Property CacheExpression() As Expression
        Get
            Return mvarCacheExpression
        End Get
    End Property

    Friend Overloads Overrides Sub OnArgument(ByVal Argument As Expression)

        ' A WithBaseExpression starts the next WITH definition, so it is passed to the parent,
        ' which becomes current. Without a parent it is kept here.
        If TypeOf Argument Is WithBaseExpression Then

            CurrentArgument = ParentExpression
            If Not ParentExpression Is Nothing Then
                ParentExpression.OnArgument(Argument)
            Else
                MyBase.OnArgument(Argument)
            End If

        ElseIf TypeOf Argument Is DelimiterExpression Then
            'if the argument is a comma then create a new member properties expression
            'the properties argument is then seralised in to the new member properties expression
            'by this function
            Dim mobjMemberPropertiesExpression As WithPropertiesExpression = New WithPropertiesExpression
            Me.Arguments.Add(mobjMemberPropertiesExpression)
            mobjMemberPropertiesExpression.OnArgument(Argument)

            'set the current argument to the new member properties expression that way the contents and tokens between the
            'calculated member and its properties are clean (ie if the argument is a comma preseted by white space and then
            'the first property then every thing in front of the first property is deleted. If the argument is a comment or
            '/r character then it is dropped and doesn't appear in the original expession but is picked up in the tokens
            'collection)
            CurrentArgument = mobjMemberPropertiesExpression

        Else
            'if none of the above then call the base class to add the 
            'current expression to the argument
            MyBase.OnArgument(Argument)
        End If

    End Sub

End Class

''' <summary>
''' Function is only applicable to DMX query
''' </summary>
Public Class WithCellCalculationExpression
    Inherits WithBaseExpression

    Private mvarNameExpression As Expression
    Private mvarFormulaNameExpression As Expression
    Private mvarFormulaExpression As Expression
    ''' <summary>
    ''' Starts empty, so CellCalculationPropertiesExpression is not Nothing before rule 7
    ''' matches.
    ''' </summary>
    Private mvarCellPropertiesExpresion As WithPropertiesExpression = New WithPropertiesExpression

    Public Sub New()
        MyBase.new()
        m_InitRules()
    End Sub

    Public Sub New(ByVal DocumentRuleSet As DocumentRuleSet)
        MyBase.new(DocumentRuleSet)
        m_InitRules()
    End Sub

    Private Overloads Sub m_InitRules()

        Dim mobjRule As Rule

        mobjRule = New Rule("Cell Calculation Keyword")
        mobjRule.Add(New KeywordExpression("cell"))
        Rules.Add(mobjRule)

        mobjRule = New Rule("Cell Calculation Keyword")
        mobjRule.Add(New KeywordExpression("calculation"))
        Rules.Add(mobjRule)


        mobjRule = New Rule("Cell Calculation Identifier")
        mobjRule.Add(New WordExpression)
        Rules.Add(mobjRule)

        mobjRule = New Rule("For Keyword")
        mobjRule.Add(New KeywordArgumentsExpression("for"))
        Rules.Add(mobjRule)

        mobjRule = New Rule("Set Expression")
        mobjRule.Add(New WordExpression())
        mobjRule.Add(New FunctionExpression)
        mobjRule.Add(New ParameterExpression)
        Rules.Add(mobjRule)

        mobjRule = New Rule("As Keyword")
        mobjRule.Add(New KeywordArgumentsExpression("as"))
        Rules.Add(mobjRule)

        mobjRule = New Rule("Calculation Formula")
        mobjRule.Add(New WordExpression)
        mobjRule.Add(New QuotedFunctionExpression(True))
        mobjRule.Add(New MemberExpression(True))
        mobjRule.Add(New FunctionExpression(True))
        mobjRule.Add(New AsExpression(True))
        mobjRule.Add(New ParameterExpression)
        Rules.Add(mobjRule)

        mobjRule = New Rule("Calculation Properties", True)
        mobjRule.Add(New WithPropertiesExpression())
        Rules.Add(mobjRule)

    End Sub

    ''' <summary>
    ''' The cases follow the zero-based rule order in m_InitRules: 2 is the identifier, 4 is the
    ''' set after the for keyword, 6 is the formula and 7 is the properties.
    ''' </summary>
    Friend Overloads Overrides Function OnRuleOk(ByVal RuleIndex As Integer, ByVal Expression As Expression) As Boolean

        Select Case RuleIndex
            Case 2
                mvarNameExpression = Expression
            Case 4
                mvarFormulaNameExpression = Expression
            Case 6
                mvarFormulaExpression = Expression
            Case 7
                ' Same run-time conversion as for member properties; rule 7 lists only a
                ' WithPropertiesExpression.
                mvarCellPropertiesExpresion = Expression
        End Select

        Return MyBase.OnRuleOk(RuleIndex, Expression)

    End Function

    Public ReadOnly Property Name() As MemberNameExpression
        Get
            Return New MemberNameExpression(mvarNameExpression)
        End Get
    End Property

    Public ReadOnly Property NameExpression() As Expression
        Get
            Return mvarNameExpression
        End Get
    End Property

    ''' <summary>
    ''' Holds the set that follows the for keyword (rule 4), not a formula name.
    ''' </summary>
    Public ReadOnly Property SetExpression() As Expression
        Get
            Return mvarFormulaNameExpression
        End Get
    End Property

    Public ReadOnly Property FormulaExpression() As Expression
        Get
            Return mvarFormulaExpression
        End Get
    End Property

    Public ReadOnly Property CellCalculationPropertiesExpression() As WithPropertiesExpression
        Get
            Return mvarCellPropertiesExpresion
        End Get
    End Property

    Friend Overloads Overrides Sub OnArgument(ByVal Argument As Expression)

        ' A WithBaseExpression starts the next WITH definition, so it goes to the parent,
        ' which becomes current. Without a parent it is kept here.
        If TypeOf Argument Is WithBaseExpression Then

            CurrentArgument = ParentExpression
            If Not ParentExpression Is Nothing Then
                ParentExpression.OnArgument(Argument)
            Else
                MyBase.OnArgument(Argument)
            End If


        ElseIf TypeOf Argument Is DelimiterExpression Then
            'if the argument is a comma then create a new member properties expression
            'the properties argument is then seralised in to the new member properties expression
            'by this function
            Dim mobjCellPropertiesExpression As WithPropertiesExpression = New WithPropertiesExpression
            Me.Arguments.Add(mobjCellPropertiesExpression)
            mobjCellPropertiesExpression.OnArgument(Argument)

            'set the current argument to the new member properties expression that way the contents and tokens between the
            'calculated member and its properties are clean (ie if the argument is a comma preseted by white space and then
            'the first property then every thing in front of the first property is deleted. If the argument is a comment or
            '/r character then it is dropped and doesn't appear in the original expession but is picked up in the tokens
            'collection)
            CurrentArgument = mobjCellPropertiesExpression

        ElseIf TypeOf Argument Is KeywordArgumentsExpression Then

            'if there is an 'as' then the function group everything after it 
            'into a member expression, this way a text expression (eg 'Axis 1') does not 
            'need to be quoted, if it is quoted then this code in not required. However it 
            'can also be used in an expression like "Axis 1" as [Axis Name]

            Dim mobjAsExpression As AsExpression = Nothing

            If Argument.Expression.ToLower = "as" Then

                Dim mobjArgument As Expression
                'if the current agruments is an 'as' then get all arguments that are present and then remove them from
                'this expression
                For Each mobjArgument In Me.Arguments
                    'if there is an as expression and the current argument is not an as (ie it is
                    'part of an expression) then add the current argument to the as expression
                    If Not mobjAsExpression Is Nothing Then mobjAsExpression.OnArgument(mobjArgument)

                    'if the argument is an 'as' and there is no an 'as, alias or as alias expression
                    'then create a new as expression

                    If TypeOf mobjArgument Is KeywordArgumentsExpression And _
                                mobjArgument.Expression.ToLower = "as" Then
                        ' Same grouping as in WithMemberExpression: only the arguments after
                        ' the last 'as' already held are collected.
                        mobjAsExpression = New AsExpression(False)
                    End If

                Next

                If mobjAsExpression Is Nothing Then
                    MyBase.OnArgument(Argument)
                Else

                    For Each mobjArgument In mobjAsExpression.Arguments
                        Me.Arguments.Remove(mobjArgument)
                    Next

                    ' The new 'as' follows the collected arguments so source order is kept,
                    ' and the AsExpression becomes current for the alias.
                    mobjAsExpression.OnArgument(Argument)
                    Me.Arguments.Add(mobjAsExpression)
                    CurrentArgument = mobjAsExpression
                End If
            Else
                MyBase.OnArgument(Argument)
            End If
        Else
            'if none of the above then call the base class to add the 
            'current expression to the argument
            MyBase.OnArgument(Argument)
        End If

    End Sub

End Class

Public Class WithPropertiesExpression
    Inherits KeywordArgumentsExpression

    Public Sub New()
        'can have a comma dilimiter
        Dim mobjRule As Rule

        mobjRule = New Rule(",", False, 1, True)
        mobjRule.Add(New DelimiterExpression(","))
        Rules.Add(mobjRule)

        'if there is a first member then a property name need to follow
        mobjRule = New Rule("Property Declaration", True, 2)
        mobjRule.Add(New VirtualFunctionExpression(True))
        Rules.Add(mobjRule)

        'if there is a next member then add a delimiter
        mobjRule = New Rule(",", True, 1, True)
        mobjRule.Add(New DelimiterExpression(","))
        Rules.Add(mobjRule)

    End Sub

    ''' <summary>
    ''' Built on each call from this expression's VirtualFunctionExpression arguments, one per
    ''' property declaration.
    ''' </summary>
    Public ReadOnly Property Properties() As GList
        Get
            Return New GList(Me, GetType(VirtualFunctionExpression))
        End Get
    End Property

    Friend Overloads Overrides Sub OnArgument(ByVal Argument As Expression)
        MyBase.OnArgument(Argument)
    End Sub

End Class


''' <summary>
''' Function is only applicable to DMX query
''' </summary>
Public Class SelectExpression
    'has keyword procedures can be an it or typed in values
    Inherits KeywordArgumentsExpression

    Public Sub New()
        MyBase.New()

        Dim mobjRule As Rule

        '<query statement expression>
        mobjRule = New Rule("Select keyword")
        mobjRule.Add(New KeywordExpression("select"))
        Rules.Add(mobjRule)

        mobjRule = New Rule("Axis expression", True)
        mobjRule.Add(New AxisExpression)
        Rules.Add(mobjRule)

        mobjRule = New Rule(",", True, 1, True)
        mobjRule.Add(New DelimiterExpression(","))
        Rules.Add(mobjRule)

    End Sub

    ''' <summary>
    ''' Runs the base rules first, then checks the axis numbers only if those passed.
    ''' </summary>
    Public Overrides Function CheckRules() As Boolean
        ' One slot per axis number, indexed by that number; it starts with slot 0 only.
        Dim mcolAxes(0) As AxisExpression
        CheckRules = MyBase.CheckRules()
        If CheckRules Then
            Dim mcolAxisExpressions As AxesExpressions
            Dim mobjAxisExpression As AxisExpression
            Dim i As Integer

            'get all the axis expressions
            'this triggers sub 'OnAxisExpressionOk') which load the collection with the numeric value of the
            'axis name expression
            mcolAxisExpressions = New AxesExpressions(Me)

            'check there are no duplicate axis names and that the axis name is an integer value
            For Each mobjAxisExpression In mcolAxisExpressions
                Select Case mobjAxisExpression.AxisIndex
                    ' -1 marks an axis name that is not a valid number. The loop carries on,
                    ' so every invalid or duplicate axis gets its own message.
                    Case -1
                        DocumentRuleSet.Messages.Add(New ErrorInvalidExpression("Axis Name", mobjAxisExpression.Start, "", mobjAxisExpression))
                        CheckRules = False
                    Case Else
                        ' Grows the array to AxisIndex + 1 slots and keeps earlier entries;
                        ' axis 3 on a one-slot array gives four slots.
                        If mcolAxes.Length <= mobjAxisExpression.AxisIndex Then ReDim Preserve mcolAxes(mobjAxisExpression.AxisIndex)
                        If mcolAxes(mobjAxisExpression.AxisIndex) Is Nothing Then
                            'add the axis expression to the collection
                            mcolAxes(mobjAxisExpression.AxisIndex) = mobjAxisExpression
                        Else
                            CheckRules = False
                            DocumentRuleSet.Messages.Add(New ErrorInvalidExpression("Duplicate Axis Name", mobjAxisExpression.Start, "", mobjAxisExpression))
                        End If
                End Select
            Next

            ' The gap check runs only when every axis had a valid, unique number. With no axes
            ' at all the array keeps its single empty slot and the loop does not run, so no
            ' gap is reported.
            If CheckRules Then
                'now check there are no gaps in the collection
                For i = 0 To mcolAxes.Length - 2
                    mobjAxisExpression = mcolAxes(i)
                    If mobjAxisExpression Is Nothing Then
                        Do Until Not mcolAxes(i) Is Nothing
                            i += 1
                        Loop

                        CheckRules = False
                        DocumentRuleSet.Messages.Add(New ErrorAxisGap(mcolAxes(i).AxisName, mcolAxes(i).Start, "", mcolAxes(i)))
                        Exit For
                    End If
                Next

            End If

        End If
    End Function

    ''' <summary>
    ''' A new list on each call, built from the AxisExpression arguments. Remove on it edits
    ''' this expression's own arguments.
    ''' </summary>
    Public ReadOnly Property Axes() As AxesExpressions
        Get
            Return New AxesExpressions(Me)
        End Get
    End Property

    Friend Overloads Overrides Sub OnArgument(ByVal Argument As Expression)
        Dim mobjAxisExpression As AxisExpression
        Dim i, intIndex As Integer

        ' The base class takes the argument first; the ON test below then regroups what this
        ' expression already holds.
        MyBase.OnArgument(Argument)

        If TypeOf Argument Is KeywordArgumentsExpression And Argument.Expression.ToLower = "on" Then
            'if the argument is an ON then find the select statment and insert the axis expression
            'after the select and before the ON. This is done as some clients such as the client
            'side formatting engine (designed before this object model) do not behave correctly if
            'the axis definitions are not in some order


            mobjAxisExpression = New AxisExpression
            mobjAxisExpression.ParentExpression = Me

            'find the select expression
            'NB loop backwards as FUJITSU Oracle driver fails of query for columns
            'defined in a sub query that has a column called "select"
            'eg select * from (select 'select' as ["select] from employees) as t1

            For i = Arguments.Count - 1 To 0 Step -1

                If TypeOf Arguments(i) Is KeywordExpression And Arguments(i).Expression.ToLower = "select" Then
                    Exit For
                End If
            Next

            ' Set before the loop because the loop hands each argument to CurrentArgument.
            CurrentArgument = mobjAxisExpression

            'add the axis expression after the select statement
            intIndex = i + 1
            'serialise the axis expression, pick up every argument
            For i = i + 1 To Arguments.Count - 1
                CurrentArgument.OnArgument(Arguments(intIndex))
                Arguments.RemoveAt(intIndex)
            Next

            ' Set again after the moves so that later tokens go to the new axis.
            CurrentArgument = mobjAxisExpression
            Me.Arguments.Add(mobjAxisExpression)
            mobjAxisExpression.ParentExpression = Me
        End If
    End Sub

End Class

Public Class AxesExpressions
    Inherits GList

    Public ReadOnly Property SelectExpression() As SelectExpression
        Get
            ' The SelectExpression given to the constructor as the parent of the list.
            Return Me.Parent
        End Get
    End Property


    Public Sub New(ByVal SelectExpression As SelectExpression)
        MyBase.New(SelectExpression, GetType(AxisExpression))
    End Sub

    Default Public Overloads ReadOnly Property Item(ByVal Index As Integer) As AxisExpression
        Get
            Return MyBase.Item(Index)
        End Get
    End Property

    Public Overloads Sub Remove(ByVal item As Expression)
        Dim mobjSelect As SelectExpression = Me.SelectExpression

        ' With a single axis there is no delimiter to take, so only the axis itself is removed
        ' below.
        If Me.Count > 1 Then

            Dim lintIndex As Integer
            Dim lintStartIndex, lintEndIndex, lintDirection As Integer
            Dim i As Integer
            Dim mobjArgument As Expression
            ' IndexOf here is the position among the axes only, while Arguments.IndexOf below
            ' is the position among all arguments of the SELECT, with the keyword and
            ' delimiters counted.
            If Me.IndexOf(item) = 0 Then
                'if removing the fist argument
                'then start the serach at the traling delimiter
                lintIndex = mobjSelect.Arguments.IndexOf(item) + 1
                lintStartIndex = lintIndex
                'serch to the end of the arguments
                lintEndIndex = mobjSelect.Arguments.Count - 1
                lintDirection = 1
            Else
                'start the serach at the preceeding delimiter
                lintIndex = mobjSelect.Arguments.IndexOf(item) - 1
                ' For a later axis the removal works at the slot just before the axis.
                ' Counting down from the last index only bounds how many removals are made;
                ' the slot removed is always lintIndex. Example: removing axis1 from [select,
                ' axis0, ",", axis1] sets lintIndex to 2, removes the comma and stops.
                lintStartIndex = mobjSelect.Arguments.Count - 1 'start last index
                lintEndIndex = lintIndex
                lintDirection = -1 'work the arguments in reverse order
            End If

            ' For the first axis this removes the arguments that follow it, one at a time at
            ' the same slot, because each removal shifts the rest down. It stops after the
            ' first delimiter. Example: arguments [select, axis0, ",", axis1]; removing axis0
            ' sets lintIndex to 2, removes the comma and stops, and the final Remove leaves
            ' [select, axis1].
            For i = lintStartIndex To lintEndIndex Step lintDirection
                mobjArgument = mobjSelect.Arguments(lintIndex)
                mobjSelect.Arguments.RemoveAt(lintIndex)
                If TypeOf mobjArgument Is DelimiterExpression Then Exit For
            Next

        End If

        'remove axis argument
        mobjSelect.Arguments.Remove(item)

    End Sub

End Class
