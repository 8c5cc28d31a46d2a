''' <summary>
''' Holds the grammar an expression parser works from (keywords, two-word keywords, delimited
''' sequences, operator-to-function mappings and function rules) and also the state a parser fills
''' while it runs: a stack of open sequences and one list of messages. Prepare must run after all
''' keywords are added, because it builds the two-word keyword index from them.
''' ConvertOperators2Functions runs after parsing has recorded each operator occurrence, and it
''' rewrites each parent's argument list so that each operator span becomes a
''' VirtualFunctionExpression node. Errors, Warnings and Information wrap the same message list and
''' filter it by message category. The other classes here are the records these collections hold.
''' </summary>
Public Class DocumentRuleSet
    ''' <summary>
    ''' Holds KeywordDeclaration items. Prepare scans them for any keyword text that contains a
    ''' space.
    ''' </summary>
    Private mvarKeywordDeclarations As New Collection
    ''' <summary>
    ''' Filled only by Prepare. It is keyed by the second word of each two-word keyword, so a lookup
    ''' starts from the word that ends the pair.
    ''' </summary>
    Private mvarDoubleKeywordDeclarations As New Collection
    ''' <summary>
    ''' SequenceDeclaration items, searched in insertion order by GetSequenceFromEndTag.
    ''' </summary>
    Private mvarSequenceDeclarations As New Collection
    ''' <summary>
    ''' Operator2Function items. Their insertion order is the order in which
    ''' ConvertOperators2Functions wraps operators.
    ''' </summary>
    Private mvarOperators2Functions As New Collection
    ''' <summary>
    ''' One list for every message category. Each call to Errors, Warnings or Information returns a
    ''' new filtered view over this same list.
    ''' </summary>
    Private mvarMessages As New List(Of ParserMessage)
    ''' <summary>
    ''' StackEntry items, each pairing a start tag with the expression it opened.
    ''' </summary>
    Private mvarStack As New Stack(Of StackEntry)
    Private mvarValidCharacters As Collection
    Private mvarFunctionDeclarations As New Collection

    ''' <summary>
    ''' Builds the two-word keyword index. For "GROUP BY" it stores a DoubleKeywordDeclaration under
    ''' key "BY" whose FirstWords holds "GROUP BY" under key "GROUP". A later "ORDER BY" is added to
    ''' that same entry's FirstWords under "ORDER". Calling it twice, or declaring the same pair
    ''' twice, adds an existing key to a Collection, which throws.
    ''' </summary>
    Public Sub Prepare()
        Dim vParts As String()

        For Each KeywordDeclaration As KeywordDeclaration In mvarKeywordDeclarations
            If KeywordDeclaration.Keyword.Contains(" ") Then
                ' Only the first two parts are used, so any words after the second are dropped
                ' from the index.
                vParts = KeywordDeclaration.Keyword.Split(" ")
                ' Collection keys are compared without regard to case, so "by" and "BY" share one
                ' entry.
                If mvarDoubleKeywordDeclarations.Contains(vParts(1)) Then
                    CType(mvarDoubleKeywordDeclarations(vParts(1)), DoubleKeywordDeclaration).FirstWords.Add(New KeywordDeclaration(vParts(0) & " " & vParts(1)), vParts(0))
                Else
                    mvarDoubleKeywordDeclarations.Add(New DoubleKeywordDeclaration(vParts(0), vParts(1)), vParts(1))
                End If

            End If
        Next
    End Sub

    ''' <summary>
    ''' A collection of KeywordDeclarations.
    ''' </summary>
    ''' <returns></returns>
    Public ReadOnly Property KeywordDeclarations() As Collection
        Get
            Return mvarKeywordDeclarations
        End Get
    End Property

    Public ReadOnly Property DoubleKeywordDeclarations As Collection
        Get
            Return mvarDoubleKeywordDeclarations
        End Get
    End Property
    Public ReadOnly Property SequenceDeclarations() As Collection
        Get
            Return mvarSequenceDeclarations
        End Get
    End Property

    ''' <summary>
    ''' Returns the first declaration whose EndTag equals the given text, scanning in insertion
    ''' order. Returns Nothing when none matches or when the collection is empty.
    ''' </summary>
    Public Function GetSequenceFromEndTag(EndTag As String) As SequenceDeclaration
        Dim vSequenceDeclaration As SequenceDeclaration
        ' Collection indexes start at 1, so the loop runs from 1 to Count.
        For vIndex As Integer = 1 To SequenceDeclarations.Count
            vSequenceDeclaration = SequenceDeclarations(vIndex)
            If vSequenceDeclaration.EndTag = EndTag Then Return vSequenceDeclaration
        Next
        Return Nothing
    End Function


    Public ReadOnly Property Operators2Functions() As Collection
        Get
            Return mvarOperators2Functions
        End Get
    End Property
    Public ReadOnly Property Stack() As Stack(Of StackEntry)
        Get
            Return mvarStack
        End Get
    End Property
    Public ReadOnly Property Messages() As List(Of ParserMessage)
        Get
            Return mvarMessages
        End Get
    End Property
    Public ReadOnly Property Errors As Messages
        Get
            ' Type.GetType with throwOnError and ignoreCase both set raises an exception if the
            ' category type cannot be found. The name is not validated in any other way.
            Return New Messages(mvarMessages, System.Type.GetType("GarroTix.CP3.Expressions.ParserError", True, True))
        End Get
    End Property
    Public ReadOnly Property Warnings As Messages
        Get
            Return New Messages(mvarMessages, System.Type.GetType("GarroTix.CP3.Expressions.ParserWarning", True, True))
        End Get
    End Property
    Public ReadOnly Property Information As Messages
        Get
            Return New Messages(mvarMessages, System.Type.GetType("GarroTix.CP3.Expressions.ParserInfo", True, True))
        End Get
    End Property

    ''' <summary>
    ''' Looks only at the first character's code: 48 to 57 are digits, 65 to 90 uppercase A to Z, 97
    ''' to 122 lowercase a to z, and 95 is the underscore. Asc raises an exception on an empty
    ''' string.
    ''' </summary>
    Public Function IsAlphaNumeric(TestCharacter As String) As Boolean
        Select Case Asc(TestCharacter)
            Case 48 To 57, 65 To 90, 97 To 122, 95
                Return True
        End Select
        Return False
    End Function
    ''' <summary>
    ''' Default handling wraps the keyword text in a WordExpression and passes it to the argument's
    ''' OnArgument. It returns CharIndex unchanged, so no extra input is consumed. Overrides can
    ''' read further into Expression and return a later index.
    ''' </summary>
    Public Overridable Function HandleKeywordArgument(Argument As ExpressionWithArguments, Keyword As String, Expression As String, CharIndex As Integer) As Integer
        Argument.OnArgument(New WordExpression(Keyword))
        Return CharIndex
    End Function

    ''' <summary>
    ''' Each recorded operator occurrence is replaced in its parent's argument list by a
    ''' VirtualFunctionExpression that holds the operand-operator-operand span, or the
    ''' operator-operand span for unary use. Example: [a, +, b] becomes [F] with F.Arguments = [a,
    ''' +, b]. Mappings are processed in list order, so wrappers made for earlier mappings are
    ''' already in the parent lists when later mappings run.
    ''' </summary>
    Public Sub ConvertOperators2Functions()
        Dim vFirstArg As Expression = Nothing
        Dim vIsUnary As Boolean = False
        Dim vFirstIndex As Integer = 0
        Dim vSecondIndex As Integer
        Dim vThirdIndex As Integer
        Dim vFunctionExpression As VirtualFunctionExpression

        For Each vOperator2Function As Operator2Function In mvarOperators2Functions
            For Each vPrimaryExpression As PrimaryExpression In vOperator2Function.Occurance
                Dim vParent = vPrimaryExpression.ParentExpression
                ' A mapping declared unary skips the left-operand lookup entirely.
                If vOperator2Function.IsUnary Then
                    vIsUnary = True
                Else
                    vIsUnary = False
                    vFirstArg = vParent.FindLeftOperand(vPrimaryExpression.Index)
                End If

                ' A "+" or "-" is treated as unary when its left operand is not a value-like
                ' expression, for example at the start of a list or directly after another
                ' operator. So in [-, x] the minus takes only x.
                If (vOperator2Function.Operator2 = "-" Or vOperator2Function.Operator2 = "+") And Not TypeOf (vFirstArg) Is WordExpression And Not TypeOf (vFirstArg) Is MemberExpression And Not TypeOf (vFirstArg) Is FunctionExpression And Not TypeOf (vFirstArg) Is VirtualFunctionExpression And
                Not TypeOf (vFirstArg) Is CaseExpression And Not TypeOf (vFirstArg) Is QuotedExpression And Not TypeOf (vFirstArg) Is StringExpression And Not TypeOf (vFirstArg) Is ParameterExpression Then
                    vIsUnary = True
                End If
                Dim vSecondArg = vParent.FindRightOperand(vPrimaryExpression.Index)

                vFunctionExpression = New VirtualFunctionExpression(vIsUnary, False)
                If vIsUnary Then
                    ' Unary spans start at the operator itself. Binary spans start at the left
                    ' operand.
                    vFirstIndex = vParent.Arguments.IndexOf(vPrimaryExpression)
                Else
                    vFirstIndex = vParent.Arguments.IndexOf(vFirstArg)
                End If

                vThirdIndex = vParent.Arguments.IndexOf(vSecondArg)
                ' The function is inserted just after the right operand, before anything is
                ' removed, so the indexes used by the copy loop still point at the span. Example:
                ' [a, +, b] becomes [a, +, b, F], and the span is 0 to 2.
                vParent.Arguments.Insert(vThirdIndex + 1, vFunctionExpression)
                Dim vToRemove As New Collection
                ' The operator expression is copied along with its operands, so it stays inside
                ' the function's argument list.
                For vSecondIndex = vFirstIndex To vThirdIndex
                    vFunctionExpression.Arguments.Add(vParent.Arguments(vSecondIndex))
                    vToRemove.Add(vParent.Arguments(vSecondIndex))
                Next

                ' Removal goes by reference after copying, so removing items does not shift
                ' positions that are still being read. Only F remains where the span was.
                For Each vRemoveArgument As Expression In vToRemove
                    vParent.Arguments.Remove(vRemoveArgument)
                Next
            Next
        Next

    End Sub

    Public ReadOnly Property FunctionDeclarations As Collection
        Get
            Return mvarFunctionDeclarations
        End Get
    End Property
End Class


#Region "IN DOCUMENT RULE SET - SEQUENCE DECLARATION"

''' <summary>
''' Pairs a start tag with an end tag that delimit a sequence in the parsed text, together with a
''' nesting behaviour. Nesting defaults to CommitAll when none is given.
''' </summary>
Public Class SequenceDeclaration
    Private mvarStartTag As String
    Private mvarEndTag As String
    Private mvarNestingBehaviour As NestingBehaviourEnum

    Public Enum NestingBehaviourEnum
        CommitAll
        RaiseError
        Stack
    End Enum
    Public Sub New(StartTag As String, EndTag As String, Optional NestingBehaviour As NestingBehaviourEnum = NestingBehaviourEnum.CommitAll)
        mvarStartTag = StartTag
        mvarEndTag = EndTag
        mvarNestingBehaviour = NestingBehaviour
    End Sub

    Public Property StartTag As String
        Get
            StartTag = mvarStartTag
        End Get
        Set(value As String)
            mvarStartTag = value
        End Set
    End Property

    Public Property EndTag As String
        Get
            EndTag = mvarEndTag
        End Get
        Set(value As String)
            mvarEndTag = value
        End Set
    End Property

    Public Property NestingBehaviour As NestingBehaviourEnum
        Get
            NestingBehaviour = mvarNestingBehaviour
        End Get
        Set(value As NestingBehaviourEnum)
            mvarNestingBehaviour = value
        End Set
    End Property
End Class

''' <summary>
''' One open sequence: the start tag seen and the expression that was opened for it. Both values are
''' fixed at construction.
''' </summary>
Public Class StackEntry
    Private mvarStartTag As String
    Private mvarArgument As Expression

    Public Sub New(StartTag As String, Argument As Expression)
        mvarStartTag = StartTag
        mvarArgument = Argument
    End Sub
    Public ReadOnly Property StartTag As String
        Get
            Return mvarStartTag
        End Get
    End Property

    Public ReadOnly Property Argument As Expression
        Get
            Return mvarArgument
        End Get
    End Property
End Class

''' <summary>
''' Maps an operator symbol to a function name. The parser records each occurrence of the operator
''' in Occurance, and ConvertOperators2Functions consumes those occurrences.
''' </summary>
Public Class Operator2Function
    Private mvarOperator As String
    Private mvarFunction As String
    Private mvarIsUnary As Boolean
    Private mvarArguments As New Collection

    Public Sub New(Operator2 As String, Function2 As String, Optional IsUnary As Boolean = False)
        mvarOperator = Operator2
        mvarFunction = Function2
        mvarIsUnary = IsUnary
    End Sub

    Public Property Operator2 As String
        Get
            Return mvarOperator
        End Get
        Set(value As String)
            mvarOperator = value
        End Set
    End Property

    Public Property Function2 As String
        Get
            Return mvarFunction
        End Get
        Set(value As String)
            mvarFunction = value
        End Set
    End Property

    ''' <summary>
    ''' PrimaryExpression occurrences of this operator. ConvertOperators2Functions reads each one's
    ''' ParentExpression and Index.
    ''' </summary>
    Public ReadOnly Property Occurance As Collection
        Get
            Return mvarArguments
        End Get
    End Property

    ''' <summary>
    ''' When True, ConvertOperators2Functions never looks for a left operand. "+" and "-" can also
    ''' become unary there even when this is False.
    ''' </summary>
    Public Property IsUnary As Boolean
        Get
            Return mvarIsUnary
        End Get
        Set(value As Boolean)
            mvarIsUnary = value
        End Set
    End Property
End Class

Public Class KeywordDeclaration
    Private mvarKeyword As String

    Public Sub New(Keyword As String)
        mvarKeyword = Keyword
    End Sub

    Public Property Keyword As String
        Get
            Return mvarKeyword
        End Get
        Set(value As String)
            mvarKeyword = value
        End Set
    End Property
End Class

''' <summary>
''' Keyword holds the second word. FirstWords is keyed by each possible first word and holds the
''' full two-word keyword.
''' </summary>
Public Class DoubleKeywordDeclaration
    Inherits KeywordDeclaration
    Private mvarFirstWords As New Collection
    Public Sub New(Keyword1 As String, Keyword2 As String)
        MyBase.New(Keyword2)
        ' Seeds FirstWords with the pair that created this entry. Prepare adds further first words
        ' that share the same second word.
        mvarFirstWords.Add(New KeywordDeclaration(Keyword1 & " " & Keyword2), Keyword1)
    End Sub

    Public ReadOnly Property FirstWords As Collection
        Get
            Return mvarFirstWords
        End Get
    End Property
End Class

''' <summary>
''' A named list of expressions carrying optional, goto and make-next-necessary settings. GotoRule
''' is -1 when no target is given.
''' </summary>
Public Class Rule
    Inherits List(Of Expression)
    Private mvarRuleName As String
    Private mvarIsOptional As Boolean
    Private mvarGotoRule As Integer
    Private mvarMakeNextNecessary As Boolean

    Public Sub New(RuleName As String, Optional IsOptional As Boolean = False, Optional GotoRule As Integer = -1, Optional MakeNextNecessary As Boolean = False)
        mvarRuleName = RuleName
        mvarIsOptional = IsOptional
        mvarGotoRule = GotoRule
        mvarMakeNextNecessary = MakeNextNecessary
    End Sub

    Public ReadOnly Property RuleName As String
        Get
            Return mvarRuleName
        End Get
    End Property

    Public Property IsOptional As Boolean
        Get
            Return mvarIsOptional
        End Get
        Set(value As Boolean)
            mvarIsOptional = value
        End Set
    End Property

    Public Property GotoRule As Integer
        Get
            Return mvarGotoRule
        End Get
        Set(value As Integer)
            mvarGotoRule = value
        End Set
    End Property

    Public Property MakeNextNecessary As Boolean
        Get
            Return mvarMakeNextNecessary
        End Get
        Set(value As Boolean)
            mvarMakeNextNecessary = value
        End Set
    End Property
End Class

''' <summary>
''' A function name with an ordered list of rules.
''' </summary>
Public Class FunctionDeclaration
    Private mvarName As String
    Private mvarRules As New List(Of Rule)

    Public Sub New(Name As String)
        mvarName = Name
    End Sub

    Public Property Name As String
        Get
            Return mvarName
        End Get
        Set(value As String)
            mvarName = value
        End Set
    End Property

    Public ReadOnly Property Rules As List(Of Rule)
        Get
            Return mvarRules
        End Get
    End Property
End Class

''' <summary>
''' An immutable name and type pair.
''' </summary>
Public Class ArgumentDeclaration
    Private mvarName As String
    Private mvarType As Type

    Public Sub New(Name As String, Type As Type)
        mvarName = Name
        mvarType = Type
    End Sub

    Public ReadOnly Property Name As String
        Get
            Return mvarName
        End Get
    End Property

    Public ReadOnly Property Type As Type
        Get
            Return mvarType
        End Get
    End Property
End Class

#End Region

#Region "OTHER STRUCTURES"
''' <summary>
''' A filtered view over a shared message list. Enumeration yields only messages whose type derives
''' from OutputType. The instance acts as its own enumerator, so each GetEnumerator call resets one
''' shared position.
''' </summary>
Public Class Messages : Implements IEnumerable(Of ParserMessage), IEnumerator(Of ParserMessage)
    Private mvarMessages As List(Of ParserMessage)
    Private mvarOutputType As Type
    Private mvarCurrentIndex As Integer

    Public Sub New(Messages As List(Of ParserMessage), OutputType As Type)
        ' Keeps the caller's list itself, so messages added later show up in this view.
        mvarMessages = Messages
        mvarOutputType = OutputType
    End Sub

    Public ReadOnly Property Count As Integer
        Get
            ' Counts by a full scan on every read. IsSubclassOf excludes messages whose type is
            ' OutputType itself.
            Count = 0
            For Each vMessage As ParserMessage In mvarMessages
                If vMessage.GetType.IsSubclassOf(mvarOutputType) Then Count += 1
            Next
        End Get
    End Property

    ''' <summary>
    ''' Reads and writes the wrapped list by raw position, which counts messages of every category.
    ''' </summary>
    Default Public Property Item(Index As Integer) As ParserMessage
        Get
            Return mvarMessages(Index)
        End Get
        Set(value As ParserMessage)
            mvarMessages(Index) = value
        End Set
    End Property

#Region "IEnumerator"
    Public ReadOnly Property Current() As ParserMessage Implements IEnumerator(Of ParserMessage).Current
        Get
            Return mvarMessages(mvarCurrentIndex)
        End Get
    End Property

    Private ReadOnly Property IEnumerator_Current() As Object Implements IEnumerator.Current
        Get
            Return mvarMessages(mvarCurrentIndex)
        End Get
    End Property

    ''' <summary>
    ''' Advances at least one step from the current position, then keeps skipping messages of other
    ''' categories. It returns False once the position reaches the end. Example: with [Warning,
    ''' Error] and an Error filter, starting at -1 it skips index 0 and stops at 1.
    ''' </summary>
    Public Function MoveNext() As Boolean Implements IEnumerator.MoveNext
        mvarCurrentIndex += 1
        If mvarCurrentIndex >= mvarMessages.Count Then Return False
        Do Until mvarMessages(mvarCurrentIndex).GetType.IsSubclassOf(mvarOutputType)
            mvarCurrentIndex += 1
            If mvarCurrentIndex >= mvarMessages.Count Then Return False
        Loop
        Return True
    End Function

    Public Sub Reset() Implements IEnumerator.Reset
        ' Setting -1 makes the next MoveNext begin its check at index 0.
        mvarCurrentIndex = -1
    End Sub
#End Region

#Region "IDisposable"
    Private disposedValue As Boolean = False        ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
            End If
        End If
        Me.disposedValue = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
        System.GC.SuppressFinalize(Me)
    End Sub
#End Region

#Region " IEnumerable "

    Public Function GetEnumerator() As System.Collections.Generic.IEnumerator(Of ParserMessage) Implements System.Collections.Generic.IEnumerable(Of ParserMessage).GetEnumerator
        ' Resets the shared position and returns this instance, so two enumerations of one view at
        ' the same time move the same cursor.
        mvarCurrentIndex = -1
        Return Me
    End Function

    Public Function GetEnumerator1() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        mvarCurrentIndex = -1
        Return Me
    End Function

#End Region

End Class
#End Region
