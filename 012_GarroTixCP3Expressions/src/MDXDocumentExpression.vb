''' <summary>
''' Parses one MDX statement and sorts it as a select, create or drillthrough by the clause rules it
''' matches. The constructor lays out rules for use library, create, drillthrough, with, select,
''' from, where and cell properties. OnRuleOk records the statement kind and the create or
''' drillthrough node, and rejects clauses that are not allowed when the document sits inside a
''' function call as a subselect. OnArgument turns a bare "properties" word into a cell-properties
''' clause. Load runs parsing, the round-trip check, the unclosed-bracket report and the rule check,
''' in that order. The clause properties search the parsed arguments by type.
''' </summary>
Public Class MDXDocumentExpression : Inherits Document
    Dim mvarCreateExpression As MDXCreateExpression
    Dim mvarDrillthroughExpression As DrillThroughExpression
    Enum TypeEnum
        [Select]
        Create
        Alter
        Drop
        Drillthrough
        Unknown
    End Enum

    ''' <summary>
    ''' Stays Unknown until a rule that fixes the kind is accepted.
    ''' </summary>
    Dim mvarDocumentType As TypeEnum = TypeEnum.Unknown
    Public ReadOnly Property DocumentType() As TypeEnum
        Get
            Return mvarDocumentType
        End Get
    End Property

    Public Sub New()
        MyBase.New(New MDXDocumentRuleSet)
        Dim R As Rule
        R = New Rule("Use Library", True, -1, False)
        R.Add(New UseLibraryExpression(True))
        Rules.Add(R)

        R = New Rule("Create expression", True, 7, False)
        R.Add(New MDXCreateExpression(True))
        Rules.Add(R)

        R = New Rule("Drillthrough expression", True, 7, False)
        R.Add(New DrillThroughExpression(True))
        Rules.Add(R)


        R = New Rule("With expression", True, 4, True)
        R.Add(New WithExpression)
        Rules.Add(R)

        R = New Rule("Select expression", False, 5, True)
        R.Add(New SelectExpression)
        Rules.Add(R)

        R = New Rule("From expression", False, -1, False)
        R.Add(New FromExpression)
        Rules.Add(R)

        R = New Rule("Where expression", True, -1, False)
        R.Add(New WhereExpression)
        Rules.Add(R)

        R = New Rule("Cell properties", True, -1, False)
        R.Add(New CellPropertiesExpression)
        Rules.Add(R)

    End Sub
    ''' <summary>
    ''' The case numbers follow the constructor's rule order: 0 use library, 1 create, 2
    ''' drillthrough, 3 with, 4 select, 5 from, 6 where, 7 cell properties.
    ''' </summary>
    Friend Overrides Function OnRuleOk(ByVal RuleIndex As Integer, ByVal Expression As Expression) As Boolean
        ' Inside a function call the document is a subselect and is always of Select type. A
        ' non-empty match for use library, create, with or cell properties is reported as invalid
        ' at that point, and the preceding expression's text is given in the message.
        If TypeOf Me.ParentExpression Is FunctionExpression Then
            mvarDocumentType = TypeEnum.Select
            Select Case RuleIndex
                Case 0
                    If Expression.Expression <> "" Then
                        Me.DocumentRuleSet.Messages.Add(New ErrorInvalidExpression("Use Library", "Select Expression", Expression.Start, Expression.PreviousExpression.Expression, Expression))
                    End If
                Case 1
                    If Expression.Expression <> "" Then
                        Me.DocumentRuleSet.Messages.Add(New ErrorInvalidExpression("Create", "Select Expression", Expression.Start, Expression.PreviousExpression.Expression, Expression))
                    End If
                Case 3
                    If Expression.Expression <> "" Then
                        Me.DocumentRuleSet.Messages.Add(New ErrorInvalidExpression("With", "Select Expression", Expression.Start, Expression.PreviousExpression.Expression, Expression))
                    End If
                Case 7
                    If Expression.Expression <> "" Then
                        Me.DocumentRuleSet.Messages.Add(New ErrorInvalidExpression("Cell Properties", "Document End", Expression.Start, Expression.PreviousExpression.Expression, Expression))
                    End If
            End Select
        Else
            ' At top level the first clause sets the kind. Create and drillthrough also keep their
            ' matched node for the typed properties, and a with or select clause makes the
            ' document a Select.
            Select Case RuleIndex
                Case 1
                    mvarDocumentType = TypeEnum.Create
                    mvarCreateExpression = Expression
                Case 2
                    mvarDocumentType = TypeEnum.Drillthrough
                    mvarDrillthroughExpression = Expression
                Case 3, 4
                    mvarDocumentType = TypeEnum.Select
            End Select
        End If
        Return MyBase.OnRuleOk(RuleIndex, Expression)
    End Function

    ''' <summary>
    ''' Builds no rules; this is the form placed as a candidate inside other rules, such as the MDX
    ''' Document rules in CPMDX and MDXDocumentsExpression.
    ''' </summary>
    Public Sub New(ByVal DeclarationOnly As Boolean)
    End Sub
    Public ReadOnly Property CreateExpression() As MDXCreateExpression
        Get
            Return mvarCreateExpression
        End Get
    End Property
    Public ReadOnly Property DrillThroughExpression() As DrillThroughExpression
        Get
            Return mvarDrillthroughExpression
        End Get
    End Property
    Public ReadOnly Property IsSubselect() As Boolean
        Get
            Return TypeOf Me.ParentExpression Is FunctionExpression
        End Get
    End Property
    ''' <summary>
    ''' The word "properties", in any case, starts a new cell-properties clause carrying the word as
    ''' its keyword argument. The clause becomes current so that following tokens can go to it.
    ''' </summary>
    Friend Overrides Sub OnArgument(ByVal Argument As Expression)
        If TypeOf Argument Is WordExpression Then
            If Argument.Expression.ToLower = "properties" Then
                Dim CPE As New CellPropertiesExpression
                CPE.Arguments.Add(New KeywordArgumentsExpression(Argument.Expression))
                Me.Arguments.Add(CPE)
                CurrentArgument = CPE
            Else
                MyBase.OnArgument(Argument)
            End If
        Else
            MyBase.OnArgument(Argument)
        End If
    End Sub
    ''' <summary>
    ''' Each clause property returns the first argument of that type, or Nothing when the clause is
    ''' absent.
    ''' </summary>
    Public ReadOnly Property WithExpression() As WithExpression
        Get
            For Each E As Expression In Me.Arguments
                If TypeOf E Is WithExpression Then Return DirectCast(E, WithExpression)
            Next
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property SelectExpression() As SelectExpression
        Get
            For Each E As Expression In Me.Arguments
                If TypeOf E Is SelectExpression Then Return DirectCast(E, SelectExpression)
            Next
            Return Nothing
        End Get
    End Property
    Public ReadOnly Property FromExpression() As FromExpression
        Get
            For Each E As Expression In Me.Arguments
                If TypeOf E Is FromExpression Then Return DirectCast(E, FromExpression)
            Next
            Return Nothing
        End Get
    End Property
    Public ReadOnly Property WhereExpression() As WhereExpression
        Get
            For Each E As Expression In Me.Arguments
                If TypeOf E Is WhereExpression Then Return DirectCast(E, WhereExpression)
            Next
            Return Nothing
        End Get
    End Property
    Public ReadOnly Property CellProperties() As CellPropertiesExpression
        Get
            For Each E As Expression In Me.Arguments
                If TypeOf E Is CellPropertiesExpression Then Return DirectCast(E, CellPropertiesExpression)
            Next
            ' Unlike the other clause properties, this returns an empty clause when none was
            ' parsed, so callers never get Nothing here.
            Return New CellPropertiesExpression
        End Get
    End Property
    ''' <summary>
    ''' Runs the same sequence as CPMDX.Load without the parameter cycle check. Each later stage
    ''' runs only when no errors have been recorded so far and the load has not been cancelled.
    ''' </summary>
    Public Overrides Sub Load(ByVal MDX As String)
        Try
            If Canceled Then Exit Sub
            Me.GetArguments(1, MDX)
            If Canceled Then Exit Sub
            Me.DocumentRuleSet.ConvertOperators2Functions()
            If Canceled Then Exit Sub
            If Canceled Then Exit Sub
            ' Compares the text rebuilt from the parse with the input; any difference means some
            ' of the input was not parsed.
            If Me.Expression <> MDX Then
                Me.DocumentRuleSet.Messages.Add(New ErrorParsingExpression("MDX"))
            End If

            If Me.DocumentRuleSet.Errors.Count = 0 Then
                For Each E As StackEntry In Me.DocumentRuleSet.Stack
                    If Canceled Then Exit Sub
                    ' Each opening left on the stack is reported with a snippet of up to 100
                    ' characters that starts at the opening.
                    Me.DocumentRuleSet.Messages.Add(New ErrorUnclosedSequence("bracket", E.StartTag, E.Argument.Start, Mid(MDX, E.Argument.Start + 1, 100) & "...", E.Argument))
                Next
            End If

            If Me.DocumentRuleSet.Errors.Count = 0 Then
                Me.CheckRules()
            End If
        Catch ex As Exception
            Me.DocumentRuleSet.Messages.Add(New ErrorException(ex))
        End Try
    End Sub

End Class
