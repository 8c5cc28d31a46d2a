''' <summary>
''' One parameter of an inner function (filter, top count, order...): the expression it works
''' on, the members it takes, its comparison operator and the value, numeric or as text.
''' </summary>
<Serializable()> Public Class CPInnerFunctionParameter
    Public Property ParameterExpression As String = ""
    Public Property ParameterMembersExpression As String = ""
    Public Property ParameterOperator As CPInnerFunction.CPInnerFunctionOperator
    Public Property ParameterExpressionConnector As CPInnerFunction.CPInnerFunctionConnector
    Public Property ParameterIsNumeric As Boolean
    Public Property ParameterValueNumeric As Double
    Public Property ParameterValueExpression As String = ""

    ' The tuple of the expression and its members ("|" separated): "[X]" with "[A]|[B]" gives
    ' "([X],[A],[B])"; without members the bare expression, without expression "".
    Public ReadOnly Property ParameterTupleExpression As String
        Get
            If ParameterExpression = "" OrElse ParameterMembersExpression = "" Then Return If(ParameterExpression, "")
            Return "(" & ParameterExpression & "," & Replace(ParameterMembersExpression, "|", ",") & ")"
        End Get
    End Property

    ' The same tuple as a one-tuple set, for NonEmpty: "{([X],[A])}".
    Public ReadOnly Property ParameterTupleExpression_NonEmpty As String
        Get
            If ParameterExpression = "" OrElse ParameterMembersExpression = "" Then Return If(ParameterExpression, "")
            Return "{" & ParameterTupleExpression & "}"
        End Get
    End Property

    Public Function Clone() As CPInnerFunctionParameter
        Return CType(MemberwiseClone(), CPInnerFunctionParameter)
    End Function
End Class

''' <summary>
''' The parameters of an inner function, in order.
''' </summary>
<Serializable()> Public Class CPInnerFunctionParameters
    Inherits CollectionBase

    Public Function Add(ByVal MyParameter As CPInnerFunctionParameter) As Integer
        Return List.Add(MyParameter)
    End Function

    Default Public ReadOnly Property Item(ByVal Index As Integer) As CPInnerFunctionParameter
        Get
            Return CType(List(Index), CPInnerFunctionParameter)
        End Get
    End Property
End Class
