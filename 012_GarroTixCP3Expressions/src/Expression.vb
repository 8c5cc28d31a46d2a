''' <summary>
''' Models source text as a tree of expression nodes, each holding its own text fragment and a link
''' to the ExpressionWithArguments that contains it. Positions are not stored. Index searches the
''' parent's Arguments list, and Start adds up sibling text lengths up the chain, so both change as
''' soon as siblings are inserted, removed or edited. NextExpression and PreviousExpression step
''' through the tree using those same links, and FindDocument climbs it to the Document root.
''' Subclasses only tag the kind of fragment: secondary ones for comments and whitespace, primary
''' ones for tokens.
''' </summary>
Public Class Expression
    Private mvarExpression As String
    ''' <summary>
    ''' Set by whoever places this node in a parent's Arguments; Nothing marks a root, which makes
    ''' Index -1 and Start 0.
    ''' </summary>
    Private mvarParentExpression As ExpressionWithArguments

#Region "'Конструкторы'"

    Public Overridable Function Copy() As Expression
        ' Builds a new instance of the runtime type through a constructor taking one String,
        ' passing only the text; the parent link is not handed over.
        Return CType(Activator.CreateInstance(Me.GetType, mvarExpression), Expression)
    End Function

    Sub New()
    End Sub

    Sub New(ByVal Expression As String)
        mvarExpression = Expression
    End Sub

#End Region

    Public Overridable Property Expression() As String
        Get
            Return mvarExpression
        End Get
        Set(ByVal Value As String)
            mvarExpression = Value
        End Set
    End Property

    Public Overridable Function CheckRules() As Boolean
        ' The base check accepts every node; overriding types can tighten it.
        Return True
    End Function

    Public Property ParentExpression() As ExpressionWithArguments
        Get
            Return mvarParentExpression
        End Get
        Set(ByVal Value As ExpressionWithArguments)
            mvarParentExpression = Value
        End Set
    End Property

    Public ReadOnly Property Index() As Integer
        Get
            If mvarParentExpression Is Nothing Then
                Return -1
            Else
                ' Found by searching the parent's list, so the cost grows with the number of
                ' siblings, and a node missing from that list gets -1.
                Return mvarParentExpression.Arguments.IndexOf(Me)
            End If
        End Get
    End Property

    Public ReadOnly Property Start() As Integer
        Get
            If mvarParentExpression Is Nothing Then
                Return 0
            Else
                Dim I As Integer
                ' Adds the text lengths of all earlier siblings, then the parent's offset; for
                ' example, a parent at 10 with earlier siblings "ab" and "c" gives 10 + 2 + 1 =
                ' 13. With Index -1 the loop does not run.
                For I = Index - 1 To 0 Step -1
                    Start += ParentExpression.Arguments(I).Expression.Length
                Next
                ' The parent's own text is not counted, so a first child starts where its parent
                ' does.
                Start += ParentExpression.Start
            End If
        End Get
    End Property

    ''' <summary>
    ''' A node with arguments steps down to its first child. Otherwise the parent's NextOfChild decides
    ''' what comes next.
    ''' </summary>
    Public ReadOnly Property NextExpression() As Expression
        Get
            If TypeOf Me Is ExpressionWithArguments Then
                If CType(Me, ExpressionWithArguments).Arguments.Count > 0 Then
                    Return CType(Me, ExpressionWithArguments).Arguments(0)
                ElseIf mvarParentExpression Is Nothing Then
                    Return Nothing
                Else
                    Return mvarParentExpression.NextOfChild(Me)
                End If
            Else
                If mvarParentExpression Is Nothing Then
                    Return Nothing
                Else
                    Return mvarParentExpression.NextOfChild(Me)
                End If
            End If
        End Get
    End Property

    Public ReadOnly Property PreviousExpression() As Expression
        Get
            If mvarParentExpression Is Nothing Then
                Return Nothing
            ElseIf Index > 0 Then
                Return mvarParentExpression.Arguments(Index - 1)
            Else
                ' A first child skips its parent and takes the parent's previous neighbour
                ' instead, so walking backward does not retrace the forward order that visits a
                ' parent before its first child.
                Return mvarParentExpression.PreviousExpression
            End If
        End Get
    End Property

    Public Function FindDocument() As Document
        ' Climbs parent links until it reaches a node that is a Document; a chain ending at a root
        ' of another type yields Nothing.
        If TypeOf Me Is Document Then
            Return CType(Me, Document)
        ElseIf mvarParentExpression Is Nothing = False Then
            Return mvarParentExpression.FindDocument
        Else
            Return Nothing
        End If
    End Function

End Class

#Region "Вторичные выражения"

Public MustInherit Class SecondaryExpression
    Inherits Expression

    Public Sub New(ByVal Expression As String)
        MyBase.New(Expression)
    End Sub

End Class

Public Class CommentaryExpression
    Inherits SecondaryExpression

    Public Sub New(ByVal Expression As String)
        MyBase.New(Expression)
    End Sub

End Class

Public Class SpaceExpression
    Inherits SecondaryExpression

    Public Sub New(ByVal Expression As String)
        MyBase.New(Expression)
    End Sub

End Class

#End Region

#Region "Первичные выражения"

Public MustInherit Class PrimaryExpression
    Inherits Expression

    ''' <summary>
    ''' Leaves the text Nothing until the Expression property is set.
    ''' </summary>
    Public Sub New()
    End Sub

    Public Sub New(ByVal Expression As String)
        MyBase.New(Expression)
    End Sub

End Class

Public Class ParameterExpression
    Inherits PrimaryExpression
    ' Константы, переменные, классы
    Public Sub New(Optional ByVal Expression As String = "")
        ' The Optional default lets New() with no argument build an empty parameter node.
        MyBase.New(Expression)
    End Sub

End Class

Public Class DelimiterExpression
    Inherits PrimaryExpression
    ' Подстановка : ;
    Public Sub New(ByVal Expression As String)
        MyBase.New(Expression)
    End Sub

End Class

Public Class KeywordExpression
    Inherits PrimaryExpression
    ' Служебные слова (ключевые слова режимы)
    Public Sub New(Optional ByVal Expression As String = "")
        MyBase.New(Expression)
    End Sub

End Class

Public Class BracketExpression
    Inherits PrimaryExpression
    ' Подстановка ( [ ] )
    Public Sub New(ByVal Expression As String)
        MyBase.New(Expression)
    End Sub

End Class

Public Class OperatorExpression
    Inherits PrimaryExpression
    ' Операторы (- + * / >> & | ^ ...)
    Public Sub New(ByVal Expression As String)
        MyBase.New(Expression)
    End Sub

    Public Sub New(ByVal Expression As String, ByVal IsUnary As Boolean)
        MyBase.New(Expression)
    End Sub

End Class

Public Class MemberSeparatorExpression
    Inherits PrimaryExpression
    ' Разделитель членов (Class.Member)
    Public Sub New(ByVal Expression As String)
        MyBase.New(Expression)
    End Sub

End Class

Public Class InvalidCharacterExpression
    Inherits PrimaryExpression
    ' Недопустимые символы
    Public Sub New(ByVal Expression As String)
        MyBase.New(Expression)
    End Sub

End Class

#End Region
