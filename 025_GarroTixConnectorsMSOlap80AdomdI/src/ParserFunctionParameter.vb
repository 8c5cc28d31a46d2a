' Holds one parameter of a parsed function call as a condition: a connector to the previous
' condition, an expression, an operator, and a right-hand value that is either a number or an
' expression, plus an optional pipe-separated list of members. The two read-only tuple properties
' combine the expression and the member list into tuple text, one bare in parentheses and one also
' wrapped in braces as a set of one tuple. All state lives in seven private fields, and every
' field is exposed through a read/write property with no validation. Clone copies all seven into a
' new instance.
Option Strict Off
Option Explicit On 

Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserEnumerations

''' <summary>
''' Instances are plain holders; nothing here checks that the operator, IsNumeric flag and the two
''' value fields agree with each other.
''' </summary>
Public Class ParserFunctionParameter
    'PARAMETRO DE CALL UDF

    '--------------------------------------------------------------------------------
    ' Declaration of member variables.
    '--------------------------------------------------------------------------------
    Private mvarParameterExpressionConnector As ParserParameterExpressionConnector
    ''' <summary>
    ''' Stays non-Nothing under both constructors as long as callers pass strings, so the tuple
    ''' properties can compare it with "".
    ''' </summary>
    Private mvarParameterExpression As String
    ''' <summary>
    ''' Tells which of the two value fields a reader of this parameter should use; the other one
    ''' keeps whatever it was given.
    ''' </summary>
    Private mvarParameterIsNumeric As Boolean
    Private mvarParameterOperator As ParserParameterOperator
    Private mvarParameterValueNumeric As Double
    Private mvarParameterValueExpression As String
    ''' <summary>
    ''' Members are stored separated by "|" and only turned into commas when a tuple property is
    ''' read.
    ''' </summary>
    Private mvarParameterMembersExpression As String

    '--------------------------------------------------------------------------------
    ' Constructor of the class. 
    '--------------------------------------------------------------------------------
    Public Sub New()
        ' Starts with no connector, no operator and empty strings, so both tuple properties return
        ' "" for a fresh instance until an expression is set.
        mvarParameterExpressionConnector = ParserParameterExpressionConnector.ExpressionNone
        mvarParameterExpression = ""
        mvarParameterIsNumeric = False
        mvarParameterOperator = ParserParameterOperator.OperatorNone
        mvarParameterValueNumeric = 0
        mvarParameterValueExpression = ""
        mvarParameterMembersExpression = ""
    End Sub

    ''' <summary>
    ''' Stores the seven arguments exactly as given, in field order, so a caller can build a
    ''' complete parameter in one call instead of setting each property.
    ''' </summary>
    Public Sub New(ByVal MyParameterExpressionConnector As ParserParameterExpressionConnector, _
                    ByVal MyParameterExpression As String, _
                    ByVal MyParameterIsNumeric As Boolean, _
                    ByVal MyParameterOperator As ParserParameterOperator, _
                    ByVal MyParameterValueNumeric As Double, _
                    ByVal MyParameterValueExpression As String, _
                    ByVal MyParameterMembersExpression As String)
        mvarParameterExpressionConnector = MyParameterExpressionConnector
        mvarParameterExpression = MyParameterExpression
        mvarParameterIsNumeric = MyParameterIsNumeric
        mvarParameterOperator = MyParameterOperator
        mvarParameterValueNumeric = MyParameterValueNumeric
        mvarParameterValueExpression = MyParameterValueExpression
        mvarParameterMembersExpression = MyParameterMembersExpression
    End Sub

    Public Property ParameterExpressionConnector() As ParserParameterExpressionConnector
        Get
            'Connector: (ninguno), AND, OR, AND NOT, OR NOT
            ParameterExpressionConnector = mvarParameterExpressionConnector
        End Get
        Set(ByVal Value As ParserParameterExpressionConnector)
            mvarParameterExpressionConnector = Value
        End Set
    End Property

    Public Property ParameterExpression() As String
        Get
            'Expression: Lo que va entre corchetes
            ParameterExpression = mvarParameterExpression
        End Get
        Set(ByVal Value As String)
            mvarParameterExpression = Value
        End Set
    End Property

    Public Property ParameterIsNumeric() As Boolean
        Get
            'Is Numeric: Si lo que va a la derecha del Operador es un entero,
            'va true, si va una expresion, va false
            ParameterIsNumeric = mvarParameterIsNumeric
        End Get
        Set(ByVal Value As Boolean)
            mvarParameterIsNumeric = Value
        End Set
    End Property

    Public Property ParameterOperator() As ParserParameterOperator
        Get
            'Operator: Ope1erador que relaciona la expresion con el valor (=,>,<,Etc.)
            ParameterOperator = mvarParameterOperator
        End Get
        Set(ByVal Value As ParserParameterOperator)
            mvarParameterOperator = Value
        End Set
    End Property

    Public Property ParameterValueNumeric() As Double
        Get
            'Value Numeric: Valor en caso de que lo que va a la derecha del 
            'Ope1erador sea un Numero
            ParameterValueNumeric = mvarParameterValueNumeric
        End Get
        Set(ByVal Value As Double)
            mvarParameterValueNumeric = Value
        End Set
    End Property

    Public Property ParameterValueExpression() As String
        Get
            'Value Expression: Valor en caso de que lo que va a la derecha del 
            'Ope1erador sea una Expresion
            ParameterValueExpression = mvarParameterValueExpression
        End Get
        Set(ByVal Value As String)
            mvarParameterValueExpression = Value
        End Set
    End Property

    Public Property ParameterMembersExpression() As String
        Get
            'MemberExpression
            ParameterMembersExpression = mvarParameterMembersExpression
        End Get
        Set(ByVal Value As String)
            mvarParameterMembersExpression = Value
        End Set
    End Property

    Public ReadOnly Property ParameterTupleExpression() As String
        Get
            'Construye la Tupla
            Dim strSAKParameterTuple_Temp As String = ""
            ' Without an expression no tuple is built, even when members are present; the result
            ' is "".
            If ParameterExpression = "" Then
                ParameterTupleExpression = strSAKParameterTuple_Temp
                Exit Property
            End If
            strSAKParameterTuple_Temp = ParameterExpression
            ' With an expression but no members, the expression comes back bare, without
            ' parentheses or braces.
            If ParameterMembersExpression = "" Then
                ParameterTupleExpression = strSAKParameterTuple_Temp
                Exit Property
            End If
            If strSAKParameterTuple_Temp <> "" Then
                strSAKParameterTuple_Temp = strSAKParameterTuple_Temp & ","
            End If
            ' Each "|" becomes a comma, so expression "[Store].[X]" with members "[A]|[B]" gives
            ' "[Store].[X],[A],[B]" before wrapping.
            strSAKParameterTuple_Temp = strSAKParameterTuple_Temp & Replace(ParameterMembersExpression, "|", ",")
            ' Continuing that example, the result is "([Store].[X],[A],[B])".
            strSAKParameterTuple_Temp = "(" & strSAKParameterTuple_Temp & ")"
            ParameterTupleExpression = strSAKParameterTuple_Temp
        End Get
    End Property

    ''' <summary>
    ''' Follows the same steps and early exits as ParameterTupleExpression; only the final wrapping
    ''' differs.
    ''' </summary>
    Public ReadOnly Property ParameterTupleExpression_NonEmpty() As String
        Get
            'Construye la Tupla
            Dim strSAKParameterTuple_Temp As String = ""
            If ParameterExpression = "" Then
                ParameterTupleExpression_NonEmpty = strSAKParameterTuple_Temp
                Exit Property
            End If
            strSAKParameterTuple_Temp = ParameterExpression
            If ParameterMembersExpression = "" Then
                ParameterTupleExpression_NonEmpty = strSAKParameterTuple_Temp
                Exit Property
            End If
            If strSAKParameterTuple_Temp <> "" Then
                strSAKParameterTuple_Temp = strSAKParameterTuple_Temp & ","
            End If
            strSAKParameterTuple_Temp = strSAKParameterTuple_Temp & Replace(ParameterMembersExpression, "|", ",")
            ' The tuple is wrapped in braces as well, so the same example gives
            ' "{([Store].[X],[A],[B])}"; the bare-expression and empty cases get no braces.
            strSAKParameterTuple_Temp = "{(" & strSAKParameterTuple_Temp & ")}"
            ParameterTupleExpression_NonEmpty = strSAKParameterTuple_Temp
        End Get
    End Property

    ''' <summary>
    ''' Returns a separate instance, so later changes to either object do not reach the other, since
    ''' every field is an enum, Boolean, Double or String.
    ''' </summary>
    Public Function Clone() As ParserFunctionParameter

        ' Starts from the default constructor and then overwrites every field, so no default value
        ' survives into the copy.
        Dim myParserFunctionParameter_Temp As New ParserFunctionParameter

        ' Copies go through the public properties one by one; the order does not matter because
        ' the setters only assign their own field.
        myParserFunctionParameter_Temp.ParameterExpressionConnector = Me.ParameterExpressionConnector
        myParserFunctionParameter_Temp.ParameterExpression = Me.ParameterExpression
        myParserFunctionParameter_Temp.ParameterIsNumeric = Me.ParameterIsNumeric
        myParserFunctionParameter_Temp.ParameterOperator = Me.ParameterOperator
        myParserFunctionParameter_Temp.ParameterValueNumeric = Me.ParameterValueNumeric
        myParserFunctionParameter_Temp.ParameterValueExpression = Me.ParameterValueExpression
        myParserFunctionParameter_Temp.ParameterMembersExpression = Me.ParameterMembersExpression

        Clone = myParserFunctionParameter_Temp

    End Function

End Class
