''' <summary>
''' Base class for every parser message: a number, a template, its arguments, the character
''' position, nearby text and the related expression. Message builds the final text by filling
''' placeholders in the template from Args, in order. ParserError, ParserWarning and ParserInfo mark
''' the category that Messages views filter on. Concrete classes fix the number and template for
''' each condition and pass their own values as Args.
''' </summary>
Public MustInherit Class ParserMessage

    Private mvarNumber As Integer
    Private mvarTemplate As String
    Private mvarArgs() As Object
    Private mvarCharacterIndex As Integer
    Private mvarNear As String
    Private mvarExpression As Expression

    Public Sub New(Number As Integer, Template As String, Args() As Object, CharIndex As Integer, Near As String, Expression As Expression)
        mvarNumber = Number
        mvarTemplate = Template
        mvarArgs = Args
        mvarCharacterIndex = CharIndex
        mvarNear = Near
        mvarExpression = Expression
    End Sub

    Public ReadOnly Property Number As Integer
        Get
            Return mvarNumber
        End Get
    End Property

    Public Property Template As String
        Get
            Return mvarTemplate
        End Get
        Set(value As String)
            mvarTemplate = value
        End Set
    End Property

    Public ReadOnly Property Args() As Object()
        Get
            Return mvarArgs
        End Get
    End Property

    Public ReadOnly Property CharIndex As Integer
        Get
            Return mvarCharacterIndex
        End Get
    End Property

    Public ReadOnly Property Near As String
        Get
            Return mvarNear
        End Get
    End Property

    Public ReadOnly Property Expression As Expression
        Get
            Return mvarExpression
        End Get
    End Property

    ''' <summary>
    ''' Scans left to right for "%" followed by a key. %i inserts the argument formatted as a whole
    ''' number, or nothing if it is not numeric. %n and %d insert the argument formatted with "n" or
    ''' "d". %s inserts its ToString. Each placeholder consumes one argument. Example: "Duplicate
    ''' name %s detected" with Args {"x"} finds "%" at position 16 and yields "Duplicate name x
    ''' detected".
    ''' </summary>
    Public ReadOnly Property Message As String
        Get
            Dim vMessage As String = mvarTemplate
            Dim vKey As String
            Dim vIndex As Integer = 0
            Dim vParamIndex As Integer = 0
            Dim vParameter As Object
            Dim vIsNumeric As Boolean

            vIndex = InStr(vMessage, "%")
            Do While vIndex > 0
                ' Once arguments run out, or when Args is Nothing, every remaining placeholder
                ' gets an empty string.
                If Args Is Nothing OrElse vParamIndex >= Args.Length Then vParameter = "" Else vParameter = mvarArgs(vParamIndex)

                vKey = Mid(vMessage, vIndex + 1, 1).ToLower
                If vKey = "i" Then
                    vIsNumeric = IsNumeric(vParameter)
                    ' FormatNumber with zero decimals rounds the value and groups digits by the
                    ' current culture, for example 1234 becomes "1,234" under en-US.
                    vMessage = Left(vMessage, vIndex - 1) & If(vIsNumeric, FormatNumber(vParameter, 0), "") & Mid(vMessage, vIndex + 2)
                    ' The resume point moves past the inserted text, so a "%" inside an argument
                    ' is never expanded.
                    vIndex += If(vIsNumeric, FormatNumber(vParameter, 0), "").Length
                    vParamIndex += 1
                ElseIf vKey = "n" Then
                    vMessage = Left(vMessage, vIndex - 1) & Format(vParameter, "n") & Mid(vMessage, vIndex + 2)
                    vIndex += Format(vParameter, "n").Length
                    vParamIndex += 1
                ElseIf vKey = "d" Then
                    vMessage = Left(vMessage, vIndex - 1) & Format(vParameter, "d") & Mid(vMessage, vIndex + 2)
                    vIndex += Format(vParameter, "d").Length
                    vParamIndex += 1
                ElseIf vKey = "s" Then
                    vMessage = Left(vMessage, vIndex - 1) & vParameter.ToString & Mid(vMessage, vIndex + 2)
                    vIndex += vParameter.ToString.Length
                    vParamIndex += 1
                Else
                    ' An unknown key leaves the "%" in place and does not consume an argument. The
                    ' next placeholder therefore gets the same argument.
                    vIndex += 1
                End If
                ' InStr is 1-based and searches from the given position onward. It returns 0 when
                ' no "%" remains, which ends the loop.
                vIndex = InStr(vIndex, vMessage, "%")
            Loop
            Return vMessage
        End Get
    End Property
End Class


''' <summary>
''' Category marker: the Warnings view matches types derived from this class.
''' </summary>
Public MustInherit Class ParserWarning : Inherits ParserMessage
    Public Sub New(Number As Integer, Template As String, Args() As Object, CharIndex As Integer, Near As String, Expression As Expression)
        MyBase.New(Number, Template, Args, CharIndex, Near, Expression)
    End Sub
End Class

''' <summary>
''' Category marker for the Information view.
''' </summary>
Public MustInherit Class ParserInfo : Inherits ParserMessage
    Public Sub New(Number As Integer, Template As String, Args() As Object, CharIndex As Integer, Near As String, Expression As Expression)
        MyBase.New(Number, Template, Args, CharIndex, Near, Expression)
    End Sub
End Class

#Region "WARNING DUPLICATE NAME  WDx"
''' <summary>
''' Both overloads use number 1001. The first names the two conflicting types, and the second gives
''' only the name.
''' </summary>
Public Class WarningDuplicateName : Inherits ParserWarning
    Public Sub New(Name As String, Type1 As String, Type2 As String, CharIndex As Integer, Expression As Expression)
        MyBase.New(1001, "Duplicate name %s detected on %s, %s", New Object() {Name, Type1, Type2}, CharIndex, "", Expression)
    End Sub
    Public Sub New(Name As String, CharIndex As Integer, Expression As Expression)
        MyBase.New(1001, "Duplicate name %s detected", New Object() {Name}, CharIndex, "", Expression)
    End Sub
End Class

#End Region

#Region "PARSER ERRORS"

''' <summary>
''' Category marker for the Errors view. All numbered error classes below derive from it.
''' </summary>
Public MustInherit Class ParserError
    Inherits ParserMessage
    Public Sub New(Number As Integer, Template As String, Args() As Object, CharIndex As Integer, Near As String, Expression As Expression)
        MyBase.New(Number, Template, Args, CharIndex, Near, Expression)
    End Sub
End Class


#Region "EXCEPTION ERROR EE0"
Public Class ErrorException
    Inherits ParserError

    Public Sub New(ex As Exception)
        ' The exception message becomes the template, with no arguments and position 0. Any
        ' placeholder in that text therefore expands to an empty string.
        MyBase.New(0, ex.Message, Nothing, Nothing, "", Nothing)
    End Sub

End Class
#End Region

#Region "EE INFINITE LOOP ERROR  EE1"
Public Class ErrorInfiniteLoop
    Inherits ParserError

    Public Sub New(Expression As String)
        ' The expression text is both part of the template and its only argument. This class
        ' shares number 1 with ErrorParsingExpression.
        MyBase.New(1, "Infinite loop detected: " & Expression, New Object() {Expression}, 1, "", Nothing)
    End Sub

End Class
#End Region
#Region "ER ERROR PROCESSING EXPRESSION ER1"
Public Class ErrorParsingExpression
    Inherits ParserError

    Public Sub New(Expression As String)
        ' The template comes from the resource file, and the expression is its single argument.
        MyBase.New(1, My.Resources.Resources.ErrorParsingExpression, New Object() {Expression}, 1, "", Nothing)
    End Sub

End Class
#End Region

#Region "EU UNCLOSED SEQUENCE ERROR  EU2"

Public Class ErrorUnclosedSequence
    Inherits ParserError

    Public Sub New(Type As String, Sequence As String, CharIndex As Integer, Near As String, Expression As Expression)
        ' Arguments are the type label, then the sequence text, in that order for the resource
        ' template.
        MyBase.New(2, My.Resources.Resources.ErrorUnclosed, New Object() {Type, Sequence}, CharIndex, Near, Expression)
    End Sub

End Class

#End Region

#Region "EB SEQUENCE CLOSED IN INVALID BLOCK  EB3"

Public Class ErrorSequenceClosedInInvalidBlock
    Inherits ParserError

    Public Sub New(StartTag As String, CharIndex As Integer, Near As String, Expression As Expression)
        MyBase.New(3, My.Resources.Resources.ErrorBracketClosedInInvalidBlock, New Object() {StartTag}, CharIndex, Near, Expression)
    End Sub

End Class

#End Region

#Region "ET SEQUENCE END TAG WITHOUT SEQUENCE START TAG  ET4"

Public Class ErrorSequenceEndWithoutSequenceStart
    Inherits ParserError

    Public Sub New(Sequence As String, CharIndex As Integer, Near As String, Expression As Expression)
        MyBase.New(4, My.Resources.Resources.ErrorBracketEndWithoutBracketStart, New Object() {Sequence}, CharIndex, Near, Expression)
    End Sub

End Class

#End Region

#Region "EC INVALID CHARACTER EC5"

Public Class ErrorInvalidCharacter
    Inherits ParserError

    Public Sub New(Character As String, CharIndex As Integer, Near As String, Expression As Expression)
        MyBase.New(5, "Invalid character %s", New Object() {Character}, CharIndex, Near, Expression)
    End Sub

End Class

#End Region

#Region "EI INVALID EXPRESSION EI6"
Public Class ErrorInvalidExpression
    Inherits ParserError

    Public Sub New(ExpressionName As String, CharIndex As Integer, Near As String, Expression As Expression)
        ' Two overloads share number 6. This one passes only the expression name.
        MyBase.New(6, My.Resources.Resources.ErrorInvalidExpression, New Object() {ExpressionName}, CharIndex, Near, Expression)
    End Sub

    Public Sub New(ExpressionName As String, ExpectedExpression As String, CharIndex As Integer, Near As String, Expression As Expression)
        ' Adds the expected expression as a second argument and uses a different resource
        ' template.
        MyBase.New(6, My.Resources.Resources.ErrorInvalidExpressionExpected, New Object() {ExpressionName, ExpectedExpression}, CharIndex, Near, Expression)
    End Sub

End Class
#End Region

#Region "EM EXPRESSION IS MISSING EM7"
Public Class ErrorExpressionIsMissing
    Inherits ParserError

    Public Sub New(ExpressionName As String, CharIndex As Integer, Near As String, ParentExpression As Expression)
        ' The expression given here is the parent the missing item belonged to.
        MyBase.New(7, My.Resources.Resources.ErrorIsMissing, New Object() {ExpressionName}, CharIndex, Near, ParentExpression)
    End Sub

End Class
#End Region

#Region "EG AXIS CREATES GAP IN SEQUENCE EG9"

Public Class ErrorAxisGap
    Inherits ParserError

    Public Sub New(AxisName As String, CharIndex As Integer, Near As String, Expression As Expression)
        ' The axis name fills the single %s.
        MyBase.New(9, "Axis %s creates sequence gap", New Object() {AxisName}, CharIndex, Near, Expression)
    End Sub

End Class
#End Region

#Region "DUPLICATE NAME  ErrorDN10"
Public Class ErrorDuplicateName : Inherits ParserError
    Public Sub New(TypeName As String, Name As String, CharIndex As Integer, Expression As Expression)
        ' The type label fills the first %s and the duplicate name the second.
        MyBase.New(10, "Duplicate %s name: %s", New Object() {TypeName, Name}, CharIndex, "", Expression)
    End Sub
End Class

#End Region

#End Region
