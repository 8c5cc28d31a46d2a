' Holds one filter condition (a connector, an item name, a comparison operator and an expression)
' and converts it to and from flat text made of "key:value;" pairs. BuildString writes the four
' values using the enum member names, and ParseString reads the same format back, so the two must
' keep identical keys and separators. ParseString fills local copies first. It writes the fields
' only when the item name, the operator and the expression were all found, so a failed parse
' leaves the object unchanged. The parameterless constructor starts from the same empty and None
' values that ParseString treats as a failed parse.
Option Explicit On
Option Strict On

''' <summary>
''' Definisce un oggetto condizione per un filtro
''' </summary>
Public Class ParserFilterCondition
    ''' <summary>
    ''' ExpressionNone is both the constructor default and a value ParseString accepts, so a
    ''' condition with no connector still parses successfully.
    ''' </summary>
    Private mvarFilterExpressionConnector As ParserParameterExpressionConnector
    Private mvarFilterItemName As String
    ''' <summary>
    ''' OperatorNone marks an unset operator; ParseString returns False whenever it ends with this
    ''' value.
    ''' </summary>
    Private mvarFilterOperator As ParserParameterOperator
    Private mvarFilterExpression As String
    ''' <summary>
    ''' Il tipo di connettore (AND, OR, NONE)
    ''' </summary>
    Public Property FilterExpressionConnector As ParserParameterExpressionConnector
        Get
            Return mvarFilterExpressionConnector
        End Get
        Set(ByVal value As ParserParameterExpressionConnector)
            mvarFilterExpressionConnector = value
        End Set
    End Property
    ''' <summary>
    ''' Lo stringa nome elemento in cui è applicata la condizione
    ''' </summary>
    ''' <remarks>Se vuoto non è mai applicabile la condizione</remarks>
    Public Property FilterItemName As String
        Get
            Return mvarFilterItemName
        End Get
        Set(ByVal value As String)
            mvarFilterItemName = value
        End Set
    End Property
    ''' <summary>
    ''' Il tipo di operatore nella condizione (=, &lt;&gt;, &gt;, &gt;=, &lt;, &lt;=, NONE)
    ''' </summary>
    Public Property FilterOperator As ParserParameterOperator
        Get
            Return mvarFilterOperator
        End Get
        Set(ByVal value As ParserParameterOperator)
            mvarFilterOperator = value
        End Set
    End Property
    ''' <summary>
    ''' La stringa per cui fare la condizione
    ''' </summary>
    ''' <remarks>Se vuota non è mai applicabile la condizione</remarks>
    Public Property FilterExpression As String
        Get
            Return mvarFilterExpression
        End Get
        Set(ByVal value As String)
            mvarFilterExpression = value
        End Set
    End Property
    ''' <summary>
    ''' Costruisce una stringa relativa all'oggetto FilterCondition
    ''' </summary>
    Public Function BuildString() As String
        ' For example, ExpressionAnd, "Year", OperatorEqual and "2020" give
        ' "ExpressionConnector:ExpressionAnd;ItemName:Year;Operator:OperatorEqual;Expression:2020;",
        ' which ParseString turns back into the same four values.
        Dim MyString As String = ""
        ' Enum ToString yields the member name, which is exactly the text ParseString's Select
        ' Case compares against.
        MyString &= "ExpressionConnector:" & Me.FilterExpressionConnector.ToString & ";"
        MyString &= "ItemName:" & FilterItemName & ";"
        MyString &= "Operator:" & Me.FilterOperator.ToString & ";"
        MyString &= "Expression:" & Me.FilterExpression & ";"
        Return MyString
    End Function
    ''' <summary>
    ''' Effettua il parse della stringa fornita
    ''' </summary>
    Public Function ParseString(ByVal MyString As String) As Boolean
        Dim MyArray() As String
        ' These locals share the property names, so inside this function the unqualified names
        ' refer to the locals and the fields stay untouched until every check has passed.
        Dim FilterExpressionConnector As ParserParameterExpressionConnector = ParserParameterExpressionConnector.ExpressionNone
        Dim FilterItemName As String = ""
        Dim FilterOperator As ParserParameterOperator = ParserParameterOperator.OperatorNone
        Dim FilterExpression As String = ""
        Try
            Dim Testo As String
            ' Lo metto su una variable per debug
            Testo = MyString
            ' The trailing ";" written by BuildString leaves a final empty element, which the test
            ' on the empty string skips. If MyString is Nothing, Split throws, the empty Catch
            ' absorbs the exception, and the empty item name makes the function return False.
            MyArray = Testo.Split(";"c)
            ' Non è un Array
            If MyArray Is Nothing Then Return False
            ' Array vuoto
            If MyArray.Length <= 0 Then Return False
            ' Lo devo parsare
            For MyI As Integer = MyArray.GetLowerBound(0) To MyArray.GetUpperBound(0)
                If MyArray(MyI) <> "" Then
                    ' Select Case True runs only the first case whose test is true. A segment is
                    ' therefore classified by the first key it contains, checked in the order
                    ' connector, item name, operator, expression.
                    Select Case True
                        Case MyArray(MyI).Contains("ExpressionConnector:")
                            MyArray(MyI) = MyArray(MyI).Replace("ExpressionConnector:", "")
                            MyArray(MyI) = MyArray(MyI).Replace(";", "")
                            If MyArray(MyI) <> "" Then
                                ' A name that matches no case leaves the connector at
                                ' ExpressionNone, and parsing continues without failing.
                                Select Case MyArray(MyI)
                                    Case ParserParameterExpressionConnector.ExpressionAnd.ToString
                                        FilterExpressionConnector = _
                                            ParserParameterExpressionConnector.ExpressionAnd
                                    Case ParserParameterExpressionConnector.ExpressionAndNot.ToString
                                        FilterExpressionConnector = _
                                            ParserParameterExpressionConnector.ExpressionAndNot
                                    Case ParserParameterExpressionConnector.ExpressionNone.ToString
                                        FilterExpressionConnector = _
                                            ParserParameterExpressionConnector.ExpressionNone
                                    Case ParserParameterExpressionConnector.ExpressionOr.ToString
                                        FilterExpressionConnector = _
                                            ParserParameterExpressionConnector.ExpressionOr
                                    Case ParserParameterExpressionConnector.ExpressionOrNot.ToString
                                        FilterExpressionConnector = _
                                            ParserParameterExpressionConnector.ExpressionOrNot
                                End Select
                            End If
                        Case MyArray(MyI).Contains("ItemName:")
                            MyArray(MyI) = MyArray(MyI).Replace("ItemName:", "")
                            MyArray(MyI) = MyArray(MyI).Replace(";", "")
                            ' Empty values are ignored, so they cannot clear a value found
                            ' earlier. When a key appears more than once, its last non-empty value
                            ' wins.
                            If MyArray(MyI) <> "" Then
                                FilterItemName = MyArray(MyI)
                            End If
                        Case MyArray(MyI).Contains("Operator:")
                            MyArray(MyI) = MyArray(MyI).Replace("Operator:", "")
                            MyArray(MyI) = MyArray(MyI).Replace(";", "")
                            If MyArray(MyI) <> "" Then
                                ' An unrecognised operator name leaves OperatorNone in place,
                                ' which the checks after the loop reject.
                                Select Case MyArray(MyI)
                                    Case ParserParameterOperator.OperatorDifferent.ToString
                                        FilterOperator = _
                                            ParserParameterOperator.OperatorDifferent
                                    Case ParserParameterOperator.OperatorEqual.ToString
                                        FilterOperator = _
                                            ParserParameterOperator.OperatorEqual
                                    Case ParserParameterOperator.OperatorLess.ToString
                                        FilterOperator = _
                                            ParserParameterOperator.OperatorLess
                                    Case ParserParameterOperator.OperatorLessOrEqual.ToString
                                        FilterOperator = _
                                            ParserParameterOperator.OperatorLessOrEqual
                                    Case ParserParameterOperator.OperatorMore.ToString
                                        FilterOperator = _
                                            ParserParameterOperator.OperatorMore
                                    Case ParserParameterOperator.OperatorMoreOrEqual.ToString
                                        FilterOperator = _
                                            ParserParameterOperator.OperatorMoreOrEqual
                                    Case ParserParameterOperator.OperatorNone.ToString
                                        FilterOperator = _
                                            ParserParameterOperator.OperatorNone
                                End Select
                            End If
                        ' A segment reaches this case only if it did not already match the
                        ' connector, item name or operator keys earlier in the Select Case.
                        Case MyArray(MyI).Contains("Expression:")
                            MyArray(MyI) = MyArray(MyI).Replace("Expression:", "")
                            MyArray(MyI) = MyArray(MyI).Replace(";", "")
                            If MyArray(MyI) <> "" Then
                                FilterExpression = MyArray(MyI)
                            End If
                    End Select
                End If
            Next MyI
        Catch Err As Exception
        End Try
        ' Controllo che sia riuscito il parsing
        If FilterItemName = "" Then Return False
        ' Because exceptions in the loop are swallowed, these checks alone decide the result. The
        ' text produced by a freshly constructed object fails here, since its operator is
        ' OperatorNone and its strings are empty.
        If FilterOperator = ParserParameterOperator.OperatorNone Then Return False
        If FilterExpression = "" Then Return False
        ' Passo ai dati veri e propri
        mvarFilterExpressionConnector = FilterExpressionConnector
        mvarFilterItemName = FilterItemName
        mvarFilterOperator = FilterOperator
        mvarFilterExpression = FilterExpression
        ' Ok
        Return True
    End Function

    ''' <summary>
    ''' Strings start empty rather than Nothing, so BuildString and the checks against the empty
    ''' string behave the same on a new object.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        mvarFilterExpressionConnector = ParserParameterExpressionConnector.ExpressionNone
        mvarFilterItemName = ""
        mvarFilterOperator = ParserParameterOperator.OperatorNone
        mvarFilterExpression = ""
    End Sub
    ''' <summary>
    ''' The values are stored exactly as given, with none of the checks ParseString applies, so this
    ''' constructor can produce a condition that ParseString would reject.
    ''' </summary>
    Public Sub New(ByVal FilterExpressionConnector As ParserParameterExpressionConnector, _
                    ByVal FilterItemName As String, _
                    ByVal FilterOperator As ParserParameterOperator, _
                    ByVal FilterExpression As String)
        mvarFilterExpressionConnector = FilterExpressionConnector
        mvarFilterItemName = FilterItemName
        mvarFilterOperator = FilterOperator
        mvarFilterExpression = FilterExpression
    End Sub
End Class
