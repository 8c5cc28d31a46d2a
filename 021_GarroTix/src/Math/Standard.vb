Option Explicit On
Imports System.Math
Imports System.Drawing

Namespace Math.Statistics

''' <summary>
''' Only Shared members and constants, so no state is kept between calls.
''' </summary>
Public Class Standard

    ''' <summary>
    ''' Constante de PI
    ''' </summary>
    ''' <remarks></remarks>
    Public Const MATH_CONSTANT_PI As Double = 3.141592653589793

    ''' <summary>
    ''' Constante de Radianes
    ''' </summary>
    ''' <remarks></remarks>
    Public Const MATH_CONSTANT_RADIAN As Double = 57.29578

    ''' <summary>
    ''' Constante E
    ''' </summary>
    ''' <remarks></remarks>
    Public Const MATH_CONSTANT_E As Double = 2.718281828459045

    ''' <summary>
    ''' Constante Gamma de Euler
    ''' </summary>
    ''' <remarks></remarks>
    Public Const MATH_EULER_GAMMA As Double = 0.57721566

    ''' <summary>
    ''' A cos para valores double
    ''' </summary>
    ''' <param name="InputValue">Valor a evaluar</param>
    ''' <returns>Valor de la operación</returns>
    ''' <remarks></remarks>
    Public Shared Function ACos(ByRef InputValue As Double) As Double

        If Abs(InputValue) = 1.0 Then
            ACos = MATH_CONSTANT_PI * Sign(InputValue)
            Exit Function
        End If

        ACos = MATH_CONSTANT_PI - Atan(InputValue / Sqrt(1 - InputValue * InputValue))

    End Function

    ''' <summary>
    ''' A CoSEC para valores double
    ''' </summary>
    ''' <param name="InputValue">Valor a analizar</param>
    ''' <returns>Resultado de la expresión</returns>
    ''' <remarks></remarks>
    Public Shared Function ACosec(ByRef InputValue As Double) As Double

        If Abs(InputValue) = 1.0 Then
            ACosec = MATH_CONSTANT_PI * Sign(InputValue)
            Exit Function
        End If

        ACosec = Atan(InputValue / Sqrt(1 - 1 / (InputValue * InputValue)))

    End Function

    ''' <summary>
    ''' A congecH para los valores double
    ''' </summary>
    ''' <param name="InputValue">Valor a evaluar</param>
    ''' <returns>Valor de la operacion</returns>
    ''' <remarks></remarks>
    Public Shared Function ACosecH(ByRef InputValue As Double) As Double

        ' The Sign factor keeps the logarithm's argument positive for negative inputs. x = 1 gives
        ' ln(1 + √2) ≈ 0.8814, x = −1 gives ln(√2 − 1) ≈ −0.8814, and x = 0 gives Infinity.
        ACosecH = Log((Sign(InputValue) * Sqrt(1 + InputValue * InputValue) + 1) / InputValue)

    End Function

    ''' <summary>
    ''' ACos para valores double
    ''' </summary>
    ''' <param name="InputValue">Valor a decvaluar</param>
    ''' <returns>Valor de la operacion</returns>
    ''' <remarks></remarks>
    Public Shared Function ACosH(ByRef InputValue As Double) As Double

        ' Defined for x ≥ 1; below 1 the square root is NaN. ACosH(1) = 0.
        ACosH = Log(InputValue + Sqrt(InputValue * InputValue - 1))

    End Function

    ''' <summary>
    ''' A seno para los valores double
    ''' </summary>
    ''' <param name="InputValue">Valor a evaluar</param>
    ''' <returns>Resultado de la operacion</returns>
    ''' <remarks></remarks>
    Public Shared Function ASin(ByRef InputValue As Double) As Double

        ' At |x| = 1 the square root below is 0, so these inputs return before the division.
        If Abs(InputValue) = 1.0 Then
            ASin = MATH_CONSTANT_PI * Sign(InputValue)
            Exit Function
        End If

        ' For |x| < 1 this is arcsin: x = 0.5 gives atan(0.577) ≈ 0.5236.
        ASin = Atan(InputValue / Sqrt(1 - InputValue * InputValue))

    End Function

    ''' <summary>
    ''' A senoH para valores double
    ''' </summary>
    ''' <param name="InputValue">Valor a evaluar</param>
    ''' <returns>Resultado de la operacion</returns>
    ''' <remarks></remarks>
    Public Shared Function ASinH(ByRef InputValue As Double) As Double

        ASinH = Log(InputValue + Sqrt(InputValue * InputValue + 1))

    End Function

    ''' <summary>
    ''' A tangente hiperbólica para valores double
    ''' </summary>
    ''' <param name="InputValue">Valor a evaluar</param>
    ''' <returns>Resultado de la operacion</returns>
    ''' <remarks></remarks>
    Public Shared Function ATanH(ByRef InputValue As Double) As Double

        ' Algebraically 0.5·ln((1 + x)/(1 − x)). For x = 0.5 this gives 0.5·ln 3 ≈ 0.5493.
        ATanH = Log((1 / InputValue + 1) / (1 / InputValue - 1)) / 2

    End Function

    ''' <summary>
    ''' Cotangente para valores double y con resultado en Radianes
    ''' </summary>
    ''' <param name="InputValue">Valor a evaluar</param>
    ''' <returns>Resultado de la operacion</returns>
    ''' <remarks></remarks>
    Public Shared Function ACtan(ByRef InputValue As Double) As Double

        ACtan = Atan(InputValue)

    End Function

    ''' <summary>
    ''' Cotangente hiperbólica para valores double
    ''' </summary>
    ''' <param name="InputValue">Valor a Evaluar</param>
    ''' <returns>Resultado de la operacion</returns>
    ''' <remarks></remarks>
    Public Shared Function ACtanH(ByRef InputValue As Double) As Double

        ' Defined for |x| > 1: ACtanH(3) = 0.5·ln 2 ≈ 0.3466, and x = 1 divides by zero.
        ACtanH = Log((InputValue + 1) / (InputValue - 1)) / 2

    End Function

    ''' <summary>
    ''' Media aritmética de valores double
    ''' </summary>
    ''' <param name="Numbers">Lista de numeros a evaluar</param>
    ''' <returns>Resultado de la operación</returns>
    ''' <remarks></remarks>
    Public Shared Function ArithmeticMean(ByVal ParamArray Numbers() As Double) As Double

        Dim Counter As Double = 0
        Dim tNumber As Double
        Dim dTotal As Double = 0

        For Each tNumber In Numbers
            If IsNumeric(tNumber) Then
                dTotal = dTotal + tNumber
                Counter += 1
            Else
                Return 0
            End If
        Next

        ' An empty list gives 0 / 0, which is NaN.
        Return dTotal / Counter

    End Function

    ''' <summary>
    ''' Media aritmética de valores long
    ''' </summary>
    ''' <param name="Numbers">Lista de numeros a evaluar</param>
    ''' <returns>Resultado de la operación</returns>
    ''' <remarks></remarks>
    Public Shared Function ArithmeticMean(ByVal ParamArray Numbers() As Long) As Long

        Dim Counter As Long = 0
        Dim tNumber As Long
        Dim dTotal As Long = 0

        For Each tNumber In Numbers
            If IsNumeric(tNumber) Then
                dTotal = dTotal + tNumber
                Counter += 1
            Else
                Return 0
            End If
        Next

        ' / divides as Double and the result is rounded back to Long with halves going to even:
        ' (1, 2) gives 2 and (2, 3) gives 2.
        Return dTotal / Counter

    End Function

    ''' <summary>
    ''' Media aritmética de valores integer
    ''' </summary>
    ''' <param name="Numbers">Lista de numeros a evaluar</param>
    ''' <returns>Resultado de la operación</returns>
    ''' <remarks></remarks>
    Public Shared Function ArithmeticMean(ByVal ParamArray Numbers() As Integer) As Integer

        Dim Counter As Long = 0
        Dim tNumber As Integer
        Dim dTotal As Integer = 0

        For Each tNumber In Numbers
            If IsNumeric(tNumber) Then
                dTotal = dTotal + tNumber
                Counter += 1
            Else
                Return 0
            End If
        Next

        ' Same rounding back to Integer as the Long overload.
        Return dTotal / Counter

    End Function

    ''' <summary>
    ''' Media aritmética de valores float
    ''' </summary>
    ''' <param name="Numbers">Lista de numeros a evaluar</param>
    ''' <returns>Resultado de la operación</returns>
    ''' <remarks></remarks>
    Public Shared Function ArithmeticMean(ByVal ParamArray Numbers() As Single) As Single

        Dim Counter As Long = 0
        Dim tNumber As Single
        Dim dTotal As Single = 0

        For Each tNumber In Numbers
            If IsNumeric(tNumber) Then
                dTotal = dTotal + tNumber
                Counter += 1
            Else
                Return 0
            End If
        Next

        ' An empty list gives 0 / 0, which is NaN for Single.
        Return dTotal / Counter

    End Function

    ''' <summary>
    ''' Sec para valores double
    ''' </summary>
    ''' <param name="InputValue">Valor a evaluar</param>
    ''' <returns>Resultado de la operacion</returns>
    ''' <remarks></remarks>
    Public Shared Function ASec(ByRef InputValue As Double) As Double

        If Abs(InputValue) = 1.0 Then
            ASec = MATH_CONSTANT_PI * Sign(InputValue)
            Exit Function
        End If

        ASec = MATH_CONSTANT_PI - Atan(InputValue / Sqrt(1 - 1 / (InputValue * InputValue)))

    End Function

    ''' <summary>
    ''' A Sec hiperbólica para valores double
    ''' </summary>
    ''' <param name="InputValue">Valor a evaluar</param>
    ''' <returns>Resultado de la operacion</returns>
    ''' <remarks></remarks>
    Public Shared Function ASecH(ByRef InputValue As Double) As Double

        ' Defined for 0 < x ≤ 1: ASecH(1) = 0 and ASecH(0.5) ≈ 1.317.
        ASecH = Log((Sqrt(1 - InputValue * InputValue) + 1) / InputValue)

    End Function

    ''' <summary>
    ''' Coseno para valores doubles
    ''' </summary>
    ''' <param name="Radians">Valor en radianes a evaluar</param>
    ''' <returns>Resultado del calculo</returns>
    ''' <remarks></remarks>
    Public Shared Function Cosec(ByRef Radians As Double) As Double

        ' Sin(0) = 0, so Cosec(0) is Infinity.
        Cosec = 1 / Sin(Radians)

    End Function

    ''' <summary>
    ''' Coseno Hiperbólico para valores double
    ''' </summary>
    ''' <param name="InputValue">Valor a evaluar</param>
    ''' <returns>Resultado de la operacion</returns>
    ''' <remarks></remarks>
    Public Shared Function CosecH(ByRef InputValue As Double) As Double

        Dim Temp As Double
        Temp = Exp(InputValue)
        ' Equals 1 / sinh. At 0 the denominator is 0 and the result is Infinity.
        CosecH = 2 / (Temp - 1 / Temp)

    End Function

    ''' <summary>
    ''' Coseno hiperbólico para valores double
    ''' </summary>
    ''' <param name="InputValue">Valor a evaluar</param>
    ''' <returns>Valor calculado con la funcion</returns>
    ''' <remarks></remarks>
    Public Shared Function CosH(ByRef InputValue As Double) As Double

        Dim Temp As Double
        Temp = Exp(InputValue)
        ' CosH(0) = (1 + 1) / 2 = 1.
        CosH = (Temp + 1 / Temp) / 2

    End Function

    ''' <summary>
    ''' Cotangente de un valor double
    ''' </summary>
    ''' <param name="Radians">Valor de evaluacion en radianes</param>
    ''' <returns>Valor de la operacion</returns>
    ''' <remarks></remarks>
    Public Shared Function Ctg(ByRef Radians As Double) As Double

        ' Tan(0) = 0, so the result at 0 is Infinity.
        Return 1 / Tan(Radians)

    End Function

    ''' <summary>
    ''' Factorial de valores long con un rango entre 0 y 170 para los resultados.
    ''' </summary>
    ''' <param name="InputValue">Numero a evaluar</param>
    ''' <returns>Resultado de la funcion</returns>
    ''' <remarks></remarks>
    Public Shared Function Factorial170(ByVal InputValue As Long) As Double

        ' 171! exceeds Double.MaxValue, so larger inputs go to Factorial681.
        If InputValue > 170 Then ' Termina en un rango mayor a 170
            'Al ser un rango mayor tiene que saltar
            ' a la formula específica para este.
            Factorial170 = Factorial681(InputValue)
        ElseIf InputValue < 0 Then ' No hay evaluaciones negativas
            Factorial170 = 0 ' Se regresa un 0
        ElseIf InputValue = 0 Then ' El factorial de un cero es un 1
            Factorial170 = 1
        Else
            ' Recurses once per unit, so the depth equals the input, at most 170. Example: 5 gives
            ' 5·4·3·2·1·1 = 120.
            Factorial170 = InputValue * Factorial170(InputValue - 1)
        End If

    End Function

    ''' <summary>
    ''' Factorial de valores double con un rango entre 0 y 170 para los resultados.
    ''' </summary>
    ''' <param name="InputValue">Numero a evaluar</param>
    ''' <returns>Resultado de la funcion</returns>
    ''' <remarks></remarks>
    Public Shared Function Factorial170(ByVal InputValue As Double) As Double

        ' CLng rounds halves to even before the handoff, so 171.5 becomes 172.
        If InputValue > 170 Then ' Termina en un rango mayor a 170
            'Al ser un rango mayor tiene que saltar
            ' a la formula específica para este.
            Factorial170 = Factorial681(CLng(InputValue))
        ElseIf InputValue < 0 Then ' No hay evaluaciones negativas
            Factorial170 = 0 ' Se regresa un 0
        ElseIf InputValue = 0 Then ' El factorial de un cero es un 1
            Factorial170 = 1
        Else
            ' A fractional input steps down past zero and so yields 0, for example 2.5 gives
            ' 2.5·1.5·0.5·0.
            Factorial170 = InputValue * Factorial170(InputValue - 1)
        End If

    End Function

    ''' <summary>
    ''' Factorial de un valor para resultados mayores a 170 y menores
    ''' que 681.
    ''' </summary>
    ''' <param name="InputNumber">Numero a evaluar</param>
    ''' <returns>Resultado de la funcion</returns>
    ''' <remarks></remarks>
    Public Shared Function Factorial681(ByVal InputNumber As Integer) As Double

        ' Factorial170 sends values above 170 here, and this sends values below 171 back, so the
        ' two never call each other in a loop.
        If InputNumber < 171 Then
            Factorial681 = Factorial170(InputNumber)
            Exit Function

        ElseIf InputNumber > 681 Then
            ' Inputs above 681 return Double.MaxValue instead of raising an error.
            Factorial681 = Double.MaxValue
            Exit Function

        Else
            Dim X As Double
            Dim Exponent As Integer
            Dim Value As String
            Dim Result As Double

            ' X and Exponent start as the mantissa and decimal exponent of 170!, about
            ' 7.2574156E+306. The loop multiplies in InputNumber down to 171, moving powers of ten
            ' from X into Exponent so that X never overflows.
            X = 7.2574156
            Exponent = 306

            Do Until InputNumber = 170

                Exponent = Exponent + CInt(Log(InputNumber) / Log(10))
                X = X * (InputNumber / 100)
                InputNumber -= 1

            Loop

            ' Moves X's own power of ten into the exponent before X is scaled down below.
            Exponent = Exponent + CInt(Log(X) / Log(10))

            ' An exponent above 308 cannot fit in a Double, so the result is Double.MaxValue.
            If Exponent <= 308 Then

                X = X / (10 ^ CInt(Log(X) / Log(10)))

                ' The rounded logarithm can overshoot and leave X below 1, so one more shift
                ' restores a single leading digit. Example: X = 3.2 gives CInt(0.505) = 1, so X =
                ' 0.32, which becomes 3.2 with Exponent − 1.
                If X < 1 Then
                    X = X * 10
                    Exponent = Exponent - 1
                End If

                ' Only a mantissa up to that of Double.MaxValue is parsed. Anything larger returns
                ' Double.MaxValue.
                If X <= 1.7976931348623157 Then
                    Value = CStr(X) & "E+" & CStr(Exponent)
                    Result = Double.Parse(Value, Globalization.NumberStyles.AllowExponent)
                Else
                    Result = Double.MaxValue
                End If

            Else
                Result = Double.MaxValue
            End If
            Factorial681 = Result
        End If

    End Function

    ''' <summary>
    ''' Factorial de un valor para resultados mayores a 170 y menores
    ''' que 681.
    ''' </summary>
    ''' <param name="InputNumber">Numero a evaluar</param>
    ''' <returns>Resultado de la funcion</returns>
    ''' <remarks></remarks>
    Public Shared Function Factorial681(ByVal InputNumber As Long) As Double

        ' Same range split as the Integer overload: below 171 goes to Factorial170, and above 681
        ' returns Double.MaxValue.
        If InputNumber < 171 Then
            Factorial681 = Factorial170(InputNumber)
            Exit Function

        ElseIf InputNumber > 681 Then
            Factorial681 = Double.MaxValue
            Exit Function

        Else
            Dim X As Double
            Dim Exponent As Integer
            Dim Value As String
            Dim Result As Double

            X = 7.2574156
            Exponent = 306

            Do Until InputNumber = 170

                Exponent = Exponent + CInt(Log(InputNumber) / Log(10))
                X = X * (InputNumber / 100)
                InputNumber -= 1

            Loop

            Exponent = Exponent + CInt(Log(X) / Log(10))

            If Exponent <= 308 Then

                X = X / (10 ^ CInt(Log(X) / Log(10)))

                If X < 1 Then
                    X = X * 10
                    Exponent = Exponent - 1
                End If

                If X <= 1.7976931348623157 Then
                    Value = CStr(X) & "E+" & CStr(Exponent)
                    Result = Double.Parse(Value, Globalization.NumberStyles.AllowExponent)
                Else
                    Result = Double.MaxValue
                End If

            Else
                Result = Double.MaxValue
            End If
            Factorial681 = Result
        End If

    End Function

    ''' <summary>
    ''' Regresa en formate string el valor numerico con el factorial
    ''' de un número integer 
    ''' </summary>
    ''' <param name="InputNumber">Valor a evaluar</param>
    ''' <returns>Resultado de la operación</returns>
    ''' <remarks></remarks>
    Public Shared Function Factorial681String(ByVal InputNumber As Integer) As String

        ' Below 171 the value is formatted with no decimals and grouped digits, for example 10
        ' gives 3,628,800 with comma grouping. From 171 on the text is "mantissaE+exponent", so
        ' the two ranges produce different formats.
        If InputNumber < 171 Then
            Factorial681String = FormatNumber(Factorial170(InputNumber), 0, TriState.True, TriState.False, TriState.True)
            Exit Function
        ElseIf InputNumber > 681 Then
            ' Double.MaxValue written out this way is a 309-digit grouped string.
            Factorial681String = FormatNumber(Double.MaxValue, 0, TriState.True, TriState.False, TriState.True)
            Exit Function
        Else
            Dim X As Double
            Dim Exponent As Integer

            X = 7.2574156
            Exponent = 306

            Do Until InputNumber = 170

                Exponent = Exponent + CInt(Log(InputNumber) / Log(10))
                X = X * (InputNumber / 100)
                InputNumber -= 1

            Loop

            Exponent = Exponent + CInt(Log(X) / Log(10))

            If Exponent <= 308 Then

                X = X / (10 ^ CInt(Log(X) / Log(10)))

                If X < 1 Then
                    X = X * 10
                    Exponent = Exponent - 1
                End If

                If X <= 1.7976931348623157 Then
                    Factorial681String = CStr(X) & "E+" & CStr(Exponent)

                Else
                    Factorial681String = FormatNumber(Double.MaxValue, 0, TriState.True, TriState.False, TriState.True)
                End If

            Else
                Factorial681String = FormatNumber(Double.MaxValue, 0, TriState.True, TriState.False, TriState.True)
            End If
        End If

    End Function

    ''' <summary>
    ''' Regresa en formate string el valor numerico con el factorial
    ''' de un número integer 
    ''' </summary>
    ''' <param name="InputNumber">Valor a evaluar</param>
    ''' <returns>Resultado de la operación</returns>
    ''' <remarks></remarks>
    Public Shared Function Factorial681String(ByVal InputNumber As Long) As String

        ' Same three ranges and formats as the Integer overload.
        If InputNumber < 171 Then
            Factorial681String = FormatNumber(Factorial170(InputNumber), 0, TriState.True, TriState.False, TriState.True)
            Exit Function
        ElseIf InputNumber > 681 Then
            Factorial681String = FormatNumber(Double.MaxValue, 0, TriState.True, TriState.False, TriState.True)
            Exit Function
        Else
            Dim X As Double
            Dim Exponent As Integer

            X = 7.2574156
            Exponent = 306

            Do Until InputNumber = 170

                Exponent = Exponent + CInt(Log(InputNumber) / Log(10))
                X = X * (InputNumber / 100)
                InputNumber -= 1

            Loop

            Exponent = Exponent + CInt(Log(X) / Log(10))

            If Exponent <= 308 Then

                X = X / (10 ^ CInt(Log(X) / Log(10)))

                If X < 1 Then
                    X = X * 10
                    Exponent = Exponent - 1
                End If

                If X <= 1.7976931348623157 Then
                    Factorial681String = CStr(X) & "E+" & CStr(Exponent)

                Else
                    Factorial681String = FormatNumber(Double.MaxValue, 0, TriState.True, TriState.False, TriState.True)
                End If

            Else
                Factorial681String = FormatNumber(Double.MaxValue, 0, TriState.True, TriState.False, TriState.True)
            End If
        End If

    End Function

    ''' <summary>
    ''' Regresa el factorial de un numero utilizando la aproximacion de Stirling
    ''' para un numero integer
    ''' </summary>
    ''' <param name="InputValue">Valor a evaluar</param>
    ''' <returns>Valor de la operación</returns>
    ''' <remarks></remarks>
    Public Shared Function FactorialStirling(ByVal InputValue As Integer) As Double

        Try
            Dim dblBuffer As Double
            ' Stirling: n! ≈ √(2πn)·(n/e)^n. For n = 5 this gives about 118.02 against 120.
            dblBuffer = Exp(-1 * InputValue) * (InputValue ^ InputValue)
            dblBuffer = dblBuffer * Sqrt(2 * MATH_CONSTANT_PI * InputValue)
            FactorialStirling = dblBuffer
        Catch ex As Exception
            FactorialStirling = Double.MaxValue
        End Try

    End Function

    ''' <summary>
    ''' Regresa el factorial de un numero utilizando la aproximacion de Stirling
    ''' para un numero long
    ''' </summary>
    ''' <param name="InputValue">Valor a evaluar</param>
    ''' <returns>Valor de la operación</returns>
    ''' <remarks></remarks>
    Public Shared Function FactorialStirling(ByVal InputValue As Long) As Double

        Try
            Dim dblBuffer As Double
            ' The same formula regrouped as e^−n · n^(n + 0.5) · √(2π).
            dblBuffer = Exp(-1 * InputValue) * InputValue ^ (InputValue + 0.5)
            dblBuffer = dblBuffer * Sqrt(2 * MATH_CONSTANT_PI)
            FactorialStirling = dblBuffer
        Catch ex As Exception
            FactorialStirling = Double.MaxValue
        End Try

    End Function

    ''' <summary>
    ''' Regresa el factorial de un numero utilizando la aproximacion de Stirling
    ''' para un numero doble
    ''' </summary>
    ''' <param name="InputValue">Valor a evaluar</param>
    ''' <returns>Valor de la operación</returns>
    ''' <remarks></remarks>
    Public Shared Function FactorialStirling(ByVal InputValue As Double) As Double

        Try
            Dim dblBuffer As Double
            dblBuffer = Exp(-InputValue) * InputValue ^ (InputValue + 0.5)
            dblBuffer = dblBuffer * Sqrt(2 * MATH_CONSTANT_PI)
            FactorialStirling = dblBuffer
        Catch ex As Exception
            FactorialStirling = Double.MaxValue
        End Try

    End Function

    ''' <summary>
    ''' Media geométrica de valores double
    ''' </summary>
    ''' <param name="Numbers">Lista de numeros a evaluar</param>
    ''' <returns>Resultado de la operación</returns>
    ''' <remarks></remarks>
    Public Shared Function GeometricMean(ByVal ParamArray Numbers() As Double) As Double

        On Error Resume Next
        ' Contador de numeros
        Dim Conter As Long = 0
        Dim tNumber As Double
        ' Total de los numeros
        Dim dTotal As Double = 1

        For Each tNumber In Numbers

            If IsNumeric(tNumber) Then
                ' The product is formed before the root. A long list can overflow to Infinity or
                ' underflow to 0, and a negative product gives NaN, for example (−2, 8) gives
                ' (−16)^0.5.
                dTotal = dTotal * tNumber
                Conter += 1
            Else
                Return 0
            End If

        Next

        ' Example: (2, 8) gives 16^(1/2) = 4.
        Return dTotal ^ (1 / Conter)
        On Error GoTo 0

    End Function

    ''' <summary>
    ''' Media geométrica de valores long
    ''' </summary>
    ''' <param name="Numbers">Numeros a evaluar</param>
    ''' <returns>Resultado de la operación</returns>
    ''' <remarks></remarks>
    Public Shared Function GeometricMean(ByVal ParamArray Numbers() As Long) As Long

        ' Contador de numeros
        Dim Conter As Long = 0
        Dim tNumber As Long
        ' Total de los numeros
        Dim dTotal As Long = 1

        For Each tNumber In Numbers

            If IsNumeric(tNumber) Then
                dTotal = dTotal * tNumber
                Conter += 1
            Else
                Return 0
            End If

        Next

        ' The Double power is rounded back to Long: (2, 8) gives 4, and (2, 3) gives 6^0.5 ≈
        ' 2.449, which becomes 2.
        Return dTotal ^ (1 / Conter)

    End Function

    ''' <summary>
    ''' Media armónica de valores double
    ''' </summary>
    ''' <param name="Numbers">Lista de numeros a evaluar</param>
    ''' <returns>Resultado de la operación</returns>
    ''' <remarks></remarks>
    Public Shared Function HarmonicMean(ByVal ParamArray Numbers() As Double) As Double

        ' Contador de numeros
        Dim Conter As Long = 0
        Dim tNumber As Double
        ' Total de los numeros
        Dim dTotal As Double = 0

        For Each tNumber In Numbers

            If IsNumeric(tNumber) Then
                ' A zero element makes its reciprocal Infinity, so the mean comes out 0.
                tNumber = 1 / tNumber
                dTotal = dTotal + tNumber
                Conter += 1
            Else
                Return 0
            End If

        Next

        ' Example: (1, 4) gives (1 + 0.25) / 2 = 0.625, and 1 / 0.625 = 1.6.
        Return 1 / (dTotal / Conter)

    End Function

    ''' <summary>
    ''' Media armónica de valores long
    ''' </summary>
    ''' <param name="Numbers">Lista de numeros a evaluar</param>
    ''' <returns>Resultado de la operación</returns>
    ''' <remarks></remarks>
    Public Shared Function HarmonicMean(ByVal ParamArray Numbers() As Long) As Long

        ' Contador de numeros
        Dim Conter As Long = 0
        Dim tNumber As Long
        ' Total de los numeros
        Dim dTotal As Long = 0

        For Each tNumber In Numbers

            If IsNumeric(tNumber) Then
                tNumber = 1 / tNumber
                dTotal = dTotal + tNumber
                Conter += 1
            Else
                Return 0
            End If

        Next

        Return 1 / (dTotal / Conter)

    End Function

    ''' <summary>
    ''' Cotangente hiperbólica para valores double
    ''' </summary>
    ''' <param name="InputValue">Valor a evaluar</param>
    ''' <returns>Resultado de la funcion</returns>
    ''' <remarks></remarks>
    Public Shared Function CotH(ByRef InputValue As Double) As Double

        Dim Temp As Double
        Temp = Exp(InputValue)
        ' At 0 the denominator is 0 and the result is Infinity.
        Return (Temp + 1 / Temp) / (Temp - 1 / Temp)

    End Function

    ''' <summary>
    ''' Sec para valores double
    ''' </summary>
    ''' <param name="Radians">Valor a evaluar. Debe de estar en radianes</param>
    ''' <returns>Resultado de la operación</returns>
    ''' <remarks></remarks>
    Public Shared Function Sec(ByRef Radians As Double) As Double

        ' Cos of π/2 as a Double is about 6.1E−17, not 0, so Sec there returns about 1.6E+16
        ' rather than Infinity.
        Sec = 1 / Cos(Radians)

    End Function

    ''' <summary>
    ''' Sec Hiperbólica para valores double
    ''' </summary>
    ''' <param name="InputValue">Valor a evaluar</param>
    ''' <returns>Resultado de la funcion</returns>
    ''' <remarks></remarks>
    Public Shared Function SecH(ByRef InputValue As Double) As Double

        Dim Temp As Double
        Temp = Exp(InputValue)
        SecH = 2 / (Temp + 1 / Temp)

    End Function

    ''' <summary>
    ''' Seno Hiperbólico de valores double
    ''' </summary>
    ''' <param name="InputValue">Valor a evaluar</param>
    ''' <returns>Resultado de la funcion</returns>
    ''' <remarks></remarks>
    Public Shared Function SinH(ByRef InputValue As Double) As Double

        Dim Temp As Double
        Temp = Exp(InputValue)
        SinH = (Temp - 1 / Temp) / 2

    End Function

    ''' <summary>
    ''' Tangente Hiperbólica para valores double
    ''' </summary>
    ''' <param name="InputValue">Valor a evaluador</param>
    ''' <returns>Resultado de la funcion</returns>
    ''' <remarks></remarks>
    Public Shared Function TanH(ByRef InputValue As Double) As Double

        Dim Temp As Double
        Temp = Exp(InputValue)
        TanH = (Temp - 1 / Temp) / (Temp + 1 / Temp)

    End Function

    ''' <summary>
    ''' Valores numericos pares
    ''' </summary>
    ''' <param name="Value">Valor long a evaluar</param>
    ''' <returns>Valor booleano True / False</returns>
    ''' <remarks></remarks>
    Public Shared Function IsEven(ByVal Value As Long) As Boolean

        ' Masking the low bit also works for negatives in two's complement: −3 And 1 = 1, so −3 is
        ' odd.
        Return (Value And 1) = 0

    End Function

    ''' <summary>
    ''' Valor numerico impar
    ''' </summary>
    ''' <param name="Value">long a evaluar True / False</param>
    ''' <returns>Valor boolean</returns>
    ''' <remarks></remarks>
    Public Shared Function IsOdd(ByVal Value As Long) As Boolean

        Return (Value And 1) <> 0

    End Function

    ''' <summary>
    ''' Potencial de un numero double
    ''' </summary>
    ''' <param name="Value">Valor a evaluar</param>
    ''' <param name="Exponent">Exponente</param>
    ''' <returns>Resultado de la funcion</returns>
    ''' <remarks></remarks>
    Public Shared Function Power(ByVal Value As Double, ByVal Exponent As Double) As Double

        ' Exponent 0 returns 1 before ^ is evaluated, so 0^0 gives 1.
        If Exponent = 0 Then
            Power = 1
        Else
            Power = Value ^ Exponent
        End If

    End Function

    ''' <summary>
    ''' Poteccial de un numero double a un entero
    ''' </summary>
    ''' <param name="Value">Valor a evaluar</param>
    ''' <param name="Exponent">Exponente</param>
    ''' <returns>Resultado de la funcion</returns>
    ''' <remarks></remarks>
    Public Shared Function Power(ByVal Value As Double, ByVal Exponent As Integer) As Double

        If Exponent = 0 Then
            Power = 1
        Else
            Power = Value ^ Exponent
        End If

    End Function

    ''' <summary>
    ''' Potencial de un valor double a un valor long
    ''' </summary>
    ''' <param name="Value">Valor a evaluar</param>
    ''' <param name="Exponent">Exponente a evaluar</param>
    ''' <returns>Resultado de la funcion</returns>
    ''' <remarks></remarks>
    Public Shared Function Power(ByVal Value As Double, ByVal Exponent As Long) As Double

        If Exponent = 0 Then
            Power = 1
        Else
            Power = Value ^ Exponent
        End If

    End Function

    ''' <summary>
    ''' Proceso para potdencia de valores integer
    ''' </summary>
    ''' <param name="Value">Valor a evaluar</param>
    ''' <param name="Exponent">Exponente a evaluar</param>
    ''' <returns>Resultado de la funcion</returns>
    ''' <remarks></remarks>
    Public Shared Function Power(ByVal Value As Integer, ByVal Exponent As Integer) As Double

        If Exponent = 0 Then
            Power = 1
        Else
            ' ^ works in Double, so Integer operands cannot overflow here. Power(2, 10) = 1024 and
            ' Power(2, −1) = 0.5.
            Power = Value ^ Exponent
        End If

    End Function

    ''' <summary>
    ''' Potencia de un valor long a un valor integer
    ''' </summary>
    ''' <param name="Value">Valor a evaluar</param>
    ''' <param name="Exponent">Exponente a evaluar</param>
    ''' <returns>Resultado de la funcion</returns>
    ''' <remarks></remarks>
    Public Shared Function Power(ByVal Value As Long, ByVal Exponent As Integer) As Double

        If Exponent = 0 Then
            Power = 1
        Else
            Power = CDbl(Value) ^ Exponent
        End If

    End Function

    ''' <summary>
    ''' Potencia de un valor long a otro long
    ''' </summary>
    ''' <param name="Value">Valor a evaluar</param>
    ''' <param name="Exponent">Exponente a evaluar</param>
    ''' <returns>Resultado de la funcion</returns>
    ''' <remarks></remarks>
    Public Shared Function Power(ByVal Value As Long, ByVal Exponent As Long) As Double

        If Exponent = 0 Then
            Power = 1
        Else
            Power = CDbl(Value) ^ Exponent
        End If

    End Function

    ''' <summary>
    ''' Determina si un valor integer es primo o no
    ''' </summary>
    ''' <param name="Value">Valor a analizar</param>
    ''' <returns>Valor boolean</returns>
    ''' <remarks></remarks>
    Public Shared Function IsPrime(ByVal Value As Long) As Boolean

        If Not IsEven(Value) Then
            Dim Divisor As Long = 3
            Dim Quotient As Long = Value

            ' Trial division by odd divisors. Example 29: 3 leaves a remainder and Quotient
            ' becomes 10; 5 leaves a remainder and Quotient becomes 6; 6 ≤ 7 ends the loop, giving
            ' True. Example 25: Quotient becomes 8 after 3, then 25 Mod 5 = 0 gives False.
            Do Until Quotient <= Divisor

                If ((Value Mod Divisor) = 0) Then
                    IsPrime = False
                    Exit Function
                End If

                ' CLng rounds the quotient. Once it is not above the next Divisor, that Divisor
                ' squared exceeds Value and no further factor is possible.
                Quotient = CLng(Value / Divisor)
                Divisor += 2

            Loop

            Return True

        End If

    End Function

    ''' <summary>
    ''' Genera numeros primos y los pone en un array
    ''' </summary>
    ''' <param name="TargetCount">Numero de primos a evaluar</param>
    ''' <returns>Resultado de la operación</returns>
    ''' <remarks></remarks>
    Public Shared Function GeneratePrimes(ByVal TargetCount As Integer) As Long()

        ' Variables de tipo long
        Dim PrimeCount As Integer
        Dim PrimeNumbers() As Long
        Dim Index As Integer
        Dim AddTest As Boolean
        Dim TestNumber As Long
        Dim ProperPrimeCount As Integer

        ' Inicia procesos de calculo

        ReDim PrimeNumbers(TargetCount + 2)
        ' Inicial las variables de primos
        PrimeNumbers(1) = 2
        ' Slot 0 is never written and slot 1 is seeded with 2. The result holds 0 at index 0,
        ' followed by TargetCount + 2 primes in slots 1 to TargetCount + 2.
        TestNumber = 3
        PrimeCount = 2
        ' ProperPrimeCount only grows, because candidates only increase.
        ProperPrimeCount = 1

        Do While PrimeCount <= TargetCount + 2

            ' Guarda los elemtnos de Primo a probar
            Do While _
            ((PrimeNumbers(ProperPrimeCount + 1) < Sqrt(TestNumber)) _
             And (PrimeNumbers(ProperPrimeCount + 1) <> 0))
                ' The <> 0 test stops the scan at the first unfilled slot. Trial division uses
                ' stored primes below the square root of TestNumber.
                ProperPrimeCount = ProperPrimeCount + 1
            Loop

            AddTest = True

            For Index = 1 To ProperPrimeCount
                If ((TestNumber Mod PrimeNumbers(Index)) = 0) Then
                    AddTest = False
                    Exit For
                End If
            Next

            If AddTest = True Then
                PrimeNumbers(PrimeCount) = TestNumber
                PrimeCount = PrimeCount + 1
            End If

            ' Only odd candidates are tested, since 2 is already in slot 1.
            TestNumber = TestNumber + 2

        Loop

        Return PrimeNumbers

    End Function

    ''' <summary>
    ''' Generacion de valores al Multiplo mas cercano. 
    ''' </summary>
    ''' <param name="dblNumber">Valor a evaluar</param>
    ''' <param name="dblRoundTo">cifra de redondeo</param>
    ''' <returns>Resultado del calculo</returns>
    ''' <remarks></remarks>
    Public Shared Function RoundTo(ByVal dblNumber As Double, ByVal dblRoundTo As Double) As Double

        On Error Resume Next
        ' Round sends halves to even. RoundTo(17, 5) gives 3.4, rounded to 3, so 15. RoundTo(12.5,
        ' 5) gives 2.5, rounded to 2, so 10.
        RoundTo = (Round(dblNumber / dblRoundTo)) * dblRoundTo

    End Function

    ''' <summary>
    ''' regresa el maximo comun divisor de dos numeros integer
    ''' </summary>
    ''' <param name="Value1">Primer valor </param>
    ''' <param name="Value2">Segundo valor</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GreatestCommonDivisor(ByVal Value1 As Integer, ByVal Value2 As Integer) As Integer

        Dim TempValue As Integer

        ' Toma los valores absolutos
        Value1 = Abs(Value1)
        Value2 = Abs(Value2)

        ' After taking absolute values, a zero sum means both inputs are zero. Abs of
        ' Integer.MinValue throws OverflowException.
        If Value1 + Value2 = 0 Then

            Return 0

        Else

            ' Euclid's algorithm. Example (12, 18): TempValue 12, remainder 6; then TempValue 6,
            ' remainder 0; returns 6.
            Do While Value1 > 0

                TempValue = Value1
                Value1 = Value2 Mod Value1
                Value2 = TempValue

            Loop

            Return TempValue

        End If

    End Function

    ''' <summary>
    ''' regresa el maximo comun divisor de dos numeros long
    ''' </summary>
    ''' <param name="Value1">Primer valor </param>
    ''' <param name="Value2">Segundo valor</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GreatestCommonDivisor(ByVal Value1 As Long, ByVal Value2 As Long) As Long

        Dim TempValue As Long

        ' Toma los valores absolutos
        Value1 = Abs(Value1)
        Value2 = Abs(Value2)

        ' Same rule as the Integer overload; Abs of Long.MinValue throws OverflowException.
        If Value1 + Value2 = 0 Then

            Return 0

        Else

            Do While Value1 > 0

                TempValue = Value1
                Value1 = Value2 Mod Value1
                Value2 = TempValue

            Loop

            Return TempValue

        End If

    End Function

    ''' <summary>
    ''' Proceso para calculo de iteracion de valores
    ''' </summary>
    ''' <param name="NodesArray">Valor de nodos</param>
    ''' <param name="LagrangePoints">Puntos de Lagrange</param>
    ''' <param name="InterpolationPoints">Puntos de interpolacion</param>
    ''' <param name="InterpolationValues">Valores de interpolacion</param>
    ''' <remarks></remarks>
    Public Shared Sub LagrangeInterpolation(ByVal NodesArray As Double(), ByRef _
                                            LagrangePoints As Double(), ByRef _
                                            InterpolationPoints As Double(), ByRef _
                                            InterpolationValues As Double())

        Dim I As Integer, J As Integer
        Dim LIndice As Double
        Dim X As Double

        Dim Var As Integer = NodesArray.Length

        ' The ByRef arrays are replaced by new ones sized to the node count, and the arrays the
        ' caller passed in are discarded.
        ReDim InterpolationValues(Var - 1)
        ReDim LagrangePoints(Var - 1)
        ' The loop below samples f(x) = 1/x at each node, so a zero node gives Infinity.
        ReDim InterpolationPoints(Var - 1)

        ' Calcula los nodos necesarios
        For I = 0 To NodesArray.Length - 1
            ' Calcula las funciones baSc de interpolacion

            InterpolationValues(I) = 1 / NodesArray(I)

        Next I

        LIndice = 1


        ' Calcula coeficientes de interpolacion de Lagrange

        For I = 0 To NodesArray.Length - 1

            For J = 0 To NodesArray.Length - 1

                If I <> J Then
                    LIndice = LIndice * (X - NodesArray(J)) / _
                                         (NodesArray(I) - NodesArray(J))
                    LagrangePoints(I) = LIndice
                End If

            Next J

            ' Without this reset the next basis would multiply onto the previous product.
            LIndice = 1

        Next I


        X = 0

        ' Calcula polinomios de interpolacion de Lagrange

        For I = 0 To NodesArray.Length - 1

            X = X + InterpolationValues(I) * LagrangePoints(I)
            ' Stores the running sum, so only the last element is the full interpolant at x = 0.
            ' Example: nodes (1, 2) give L = (2, −1) and values (1, 0.5), so InterpolationPoints =
            ' (2, 1.5).
            InterpolationPoints(I) = X

        Next I

    End Sub

    ''' <summary>
    ''' Ecuaciones diferenciales - Euler
    ''' </summary>
    ''' <param name="ExtremeA">Extremo A</param>
    ''' <param name="ExtremeB">Extremo B</param>
    ''' <param name="InputNumber">Numero de ingreso</param>
    ''' <param name="Alpha">Alpha</param>
    ''' <param name="TRoots">Valores T</param>
    ''' <param name="WRoots">Valores W</param>
    ''' <remarks></remarks>
    Public Shared Sub DifferentialEquationsEuler(ByVal ExtremeA As Double, _
                                                 ByVal ExtremeB As Double, _
                                                 ByVal InputNumber As Integer, _
                                                 ByVal Alpha As Double, _
                                                 ByRef TRoots As Double(), _
                                                 ByRef WRoots As Double())

        Dim I As Integer
        Dim H As Double
        Dim T As Double
        Dim W As Double
        Dim F As Double

        ' InputNumber = 0 gives empty arrays and no steps.
        ReDim TRoots(InputNumber - 1)
        ReDim WRoots(InputNumber - 1)


        H = (ExtremeB - ExtremeA) / InputNumber

        T = ExtremeA

        W = Alpha

        For I = 1 To InputNumber

            ' The right-hand side is fixed: y' = y − t² + 1, with y(ExtremeA) = Alpha.
            F = W - (T ^ 2) + 1

            ' Example: a = 0, b = 2, N = 10, Alpha = 0.5 gives H = 0.2, F = 1.5, and a first W of
            ' 0.8 at T = 0.2.
            W = W + H * F

            ' T is recomputed from ExtremeA rather than accumulated, so rounding does not build up
            ' over many steps.
            T = ExtremeA + I * H

            ' Outputs start one step past ExtremeA. The initial point is not stored, and the last
            ' T equals ExtremeB up to rounding.
            TRoots(I - 1) = T

            WRoots(I - 1) = W

        Next

    End Sub

    ''' <summary>
    ''' Calcula Ecuaciones diferenciales - Runge kutta
    ''' </summary>
    ''' <param name="ExtremeA">Extremo a</param>
    ''' <param name="ExtremeB">Extremo B</param>
    ''' <param name="InputNumber">Numero de ingreso</param>
    ''' <param name="Alpha">Valor alpha</param>
    ''' <param name="TRoots">Valores PRamT</param>
    ''' <param name="WRoots">Valores PRamW</param>
    ''' <remarks></remarks>
    Public Shared Sub DifferentialEquationsRungeKutta(ByVal ExtremeA As Double, _
                                                      ByVal ExtremeB As Double, _
                                                      ByVal InputNumber As Integer, _
                                                      ByVal Alpha As Double, _
                                                      ByRef TRoots As Double(), _
                                                      ByRef WRoots As Double())

        Dim I As Integer
        Dim H As Double
        Dim t As Double
        Dim W As Double
        Dim K1 As Double
        Dim K2 As Double
        Dim K3 As Double
        Dim K4 As Double

        ReDim TRoots(InputNumber - 1)
        ReDim WRoots(InputNumber - 1)

        H = (ExtremeB - ExtremeA) / InputNumber

        t = ExtremeA

        W = Alpha

        ' Writes the starting point to the console once per call.
        Console.WriteLine("Valor de t = {0}, Valor de W = {1}", t, W)

        For I = 1 To InputNumber


            ' Fourth-order Runge-Kutta on the same y' = y − t² + 1. K2 and K3 sample the midpoint
            ' t + H/2, and K4 samples the end of the step.
            K1 = H * (W - (t ^ 2) + 1)

            K2 = H * (W + (K1 / 2) - (t + (H / 2)) ^ 2 + 1)

            K3 = H * (W + (K2 / 2) - (t + (H / 2)) ^ 2 + 1)

            K4 = H * (W + K3 - (t + H) ^ 2 + 1)

            ' Weights are 1, 2, 2, 1 over 6. With a = 0, b = 2, N = 10, Alpha = 0.5: K1 = 0.3, K2
            ' = 0.328, K3 = 0.3308, K4 = 0.35816, so W ≈ 0.8292933 at t = 0.2.
            W = W + (K1 + 2 * K2 + 2 * K3 + K4) / 6

            t = ExtremeA + I * H

            TRoots(I - 1) = t

            WRoots(I - 1) = W

        Next

    End Sub

    ''' <summary>
    ''' Devuelve un alista de valores Fibonacci
    ''' </summary>
    ''' <param name="InputNumber">valor a evaluar </param>
    ''' <returns>lista fibonacci</returns>
    ''' <remarks></remarks>
    Public Shared Function Fibonacci(ByVal InputNumber As Integer) As Double()

        Dim Index As Integer
        Dim Limit As Integer
        Dim OutputNumber As Double()

        ' The number is stored as base-10^9 limbs, least significant at index 1, and index 0 is
        ' never used. The size is CInt(n × 0.208988) \ 9 + 2, for example n = 100 gives 21 \ 9 + 2
        ' = 4.
        Dim Fibon1(CType(InputNumber * 0.208988, Integer) \ 9 + 2) As Integer
        Dim Fibon2(CType(InputNumber * 0.208988, Integer) \ 9 + 2) As Integer
        Dim Result(CType(InputNumber * 0.208988, Integer) \ 9 + 2) As Integer

        ' Fibon1 and Fibon2 both start at 1, so after InputNumber − 2 steps Fibon1 holds term
        ' InputNumber. For InputNumber of 2 or less the loop does not run and the value is 1.
        Fibon1(1) = 1
        Fibon2(1) = 1
        Result(1) = 0

        For I = 1 To InputNumber - 2

            ' Limit only grows with I, and since I < InputNumber it never passes the arrays' upper
            ' bound, so Fibon1(J + 1) below stays in range.
            Limit = CType(I * 0.208988, Integer) \ 9 + 2

            ' The older term must be copied out before Fibon2 is overwritten. Reversing these two
            ' copies would lose it.
            Fibon2.CopyTo(Result, 0)

            Fibon1.CopyTo(Fibon2, 0)

            For J = 1 To Limit - 1

                Fibon1(J) = Fibon2(J) + Result(J)

            Next J

            For J = 1 To Limit - 1

                ' Two limbs below 10^9 plus a carry of 1 stay under 2 × 10^9, which is below
                ' Integer.MaxValue, so one subtraction normalizes a limb. Ascending J lets a carry
                ' into J + 1 be handled in the same pass.
                If Fibon1(J) >= 1000000000 Then

                    Fibon1(J) -= 1000000000

                    Fibon1(J + 1) += 1

                End If

            Next J

        Next I

        ReDim OutputNumber(Fibon1.Length - 1)

        Index = 0

        ' Output runs most significant limb first, and leading limbs can be 0. To read the number,
        ' pad each limb after the first to nine digits.
        For K = Fibon1.Length - 1 To 1 Step -1

            OutputNumber(Index) = Fibon1(K)
            Index += 1

        Next K

        Return OutputNumber

    End Function

    ''' <summary>
    ''' Distancia entre 2 puntos
    ''' </summary>
    ''' <param name="PointA">punto 1</param>
    ''' <param name="PointB">punto 2</param>
    ''' <returns>valor de la distancia</returns>
    ''' <remarks></remarks>
    Public Shared Function PointDistance(ByVal PointA As Point, _
                                          ByVal PointB As Point) As Double

        ' The Rectangle only holds the signed differences, and squaring makes their sign
        ' irrelevant. Example: (0, 0) to (3, 4) gives 5.
        Dim Rctng As New Rectangle(0, 0, PointB.X - PointA.X, PointA.Y - PointB.Y)

        Return Sqrt((Rctng.Width) * (Rctng.Width) + _
                    (Rctng.Height) * (Rctng.Height))

    End Function

#Region "Calculo de máximos y mínimos en matrices"
    ''' <summary>
    ''' Mínimo de un arreglo integer
    ''' </summary>
    ''' <param name="Array">Arreglo a evaluar</param>
    ''' <returns>Valor integer del mínimo</returns>
    ''' <remarks></remarks>
    Public Shared Function MinNumericArray(ByVal Array() As Integer) As Integer

        Dim Index As Integer
        Dim Result As Integer

        ' An empty array skips the loop and returns this seed.
        Result = Integer.MaxValue

        For Index = LBound(Array) To UBound(Array)

            Result = Min(Result, Array(Index))

        Next

        Return Result

    End Function

    ''' <summary>
    ''' Mínimo de un arreglo long
    ''' </summary>
    ''' <param name="Array">Arreglo a evaluar</param>
    ''' <returns>Valor long del mínimo</returns>
    ''' <remarks></remarks>
    Public Shared Function MinNumericArray(ByVal Array() As Long) As Long

        Dim Index As Integer
        Dim Result As Long

        Result = Integer.MaxValue

        For Index = LBound(Array) To UBound(Array)

            Result = Min(Result, Array(Index))

        Next

        Return Result

    End Function

    ''' <summary>
    ''' Mínimo de un arreglo double
    ''' </summary>
    ''' <param name="Array">Arreglo a evaluar</param>
    ''' <returns>Valor double del mínimo</returns>
    ''' <remarks></remarks>
    Public Shared Function MinNumericArray(ByVal Array() As Double) As Double

        Dim Index As Integer
        Dim Result As Double

        Result = Integer.MaxValue

        For Index = LBound(Array) To UBound(Array)

            ' Math.Min returns NaN when either argument is NaN, so one NaN element makes the
            ' result NaN.
            Result = Min(Result, Array(Index))

        Next

        Return Result

    End Function

    ''' <summary>
    ''' Máximo de un arreglo integer
    ''' </summary>
    ''' <param name="Array">Arreglo a evaluar</param>
    ''' <returns>Valor integer del máximo</returns>
    ''' <remarks></remarks>
    Public Shared Function MaxNumericArray(ByVal Array() As Integer) As Integer

        Dim Index As Integer
        Dim Result As Integer

        Result = Integer.MinValue

        For Index = LBound(Array) To UBound(Array)

            Result = Max(Result, Array(Index))

        Next

        Return Result

    End Function

    ''' <summary>
    ''' Máximo de un arreglo long
    ''' </summary>
    ''' <param name="Array">Arreglo a evaluar</param>
    ''' <returns>Valor long del máximo</returns>
    ''' <remarks></remarks>
    Public Shared Function MaxNumericArray(ByVal Array() As Long) As Long

        Dim Index As Integer
        Dim Result As Long

        Result = Integer.MinValue

        For Index = LBound(Array) To UBound(Array)

            Result = Max(Result, Array(Index))

        Next

        Return Result

    End Function

    ''' <summary>
    ''' Máximo de un arreglo double
    ''' </summary>
    ''' <param name="Array">Arreglo a evaluar</param>
    ''' <returns>Valor double del máximo</returns>
    ''' <remarks></remarks>
    Public Shared Function MaxNumericArray(ByVal Array() As Double) As Double

        Dim Index As Integer
        Dim Result As Double

        Result = Integer.MinValue

        For Index = LBound(Array) To UBound(Array)

            ' Math.Max returns NaN when either argument is NaN, so one NaN element makes the
            ' result NaN.
            Result = Max(Result, Array(Index))

        Next

        Return Result

    End Function

#End Region

    ''' <summary>
    ''' Ordena los números de Menor a Mayor
    ''' </summary>
    ''' <param name="Array">Números a ordenar</param>
    ''' <returns>Lista de números de Menor a Mayor</returns>
    ''' <remarks></remarks>
    Public Shared Function SortNumericArray1(ByVal Array() As Double) As Double()

        Dim I, J As Integer
        Dim Tam As Integer
        Dim Aux As Double

        Tam = UBound(Array) - LBound(Array) + 1
        ' The copy is one longer than the input. Index 0 stays 0 and the sorted values occupy 1 to
        ' Tam, so callers must skip index 0.
        Dim ArraySort(Tam) As Double

        For I = 1 To Tam
            ArraySort(I) = Array(I - 1)
        Next I

        For I = 1 To Tam
            For J = 1 To Tam
                Aux = ArraySort(I)
                If (Aux < ArraySort(J)) Then 'Verifica el tipo de orden
                    ArraySort(I) = ArraySort(J)
                    ArraySort(J) = Aux
                End If
            Next
        Next

        SortNumericArray1 = ArraySort

    End Function

    ''' <summary>
    ''' Ordena los números de Menor a Mayor
    ''' </summary>
    ''' <param name="Array">Números a ordenar</param>
    ''' <returns>Lista de números de Menor a Mayor</returns>
    ''' <remarks></remarks>
    Public Shared Function SortNumericArray(ByVal Array() As Double) As Double()

        Dim I, J As Integer
        Dim Tam As Integer
        Dim Aux As Double

        Tam = UBound(Array) - LBound(Array) + 1
        Dim ArraySort(Tam - 1) As Double

        For I = 0 To Tam - 1
            ArraySort(I) = Array(I)
        Next I

        ' For every pair, a smaller ArraySort(I) is swapped with ArraySort(J), and after all
        ' passes the values are ascending. This costs Tam² comparisons and leaves the caller's
        ' array unchanged.
        For I = 0 To Tam - 1
            For J = 0 To Tam - 1
                Aux = ArraySort(I)
                If (Aux < ArraySort(J)) Then 'Verifica el tipo de orden
                    ArraySort(I) = ArraySort(J)
                    ArraySort(J) = Aux
                End If
            Next
        Next

        SortNumericArray = ArraySort

    End Function

    ''' <summary>
    ''' Ordena los números en un arreglo de Menor a Mayor
    ''' </summary>
    ''' <param name="Array">Arreglo a evaluar</param>
    ''' <returns>arreglo de valores long</returns>
    ''' <remarks></remarks>
    Public Shared Function SortNumericArray(ByVal Array() As Long) As Long()

        Dim I, J As Integer
        Dim Tam As Integer
        Dim Aux As Long

        Tam = UBound(Array) - LBound(Array) + 1
        ' As in SortNumericArray1, index 0 of the result stays 0 and the sorted values sit at 1 to
        ' Tam.
        Dim ArraySort(Tam) As Long

        For I = 1 To Tam
            ArraySort(I) = Array(I - 1)
        Next I

        For I = 1 To Tam
            For J = 1 To Tam
                Aux = ArraySort(I)
                If (Aux < ArraySort(J)) Then 'Verifica el tipo de orden
                    ArraySort(I) = ArraySort(J)
                    ArraySort(J) = Aux
                End If
            Next
        Next

        SortNumericArray = ArraySort

    End Function

    ''' <summary>
    ''' Ordena los números en un arreglo de Menor a Mayo
    ''' </summary>
    ''' <param name="Array">Arreglo a evaluar</param>
    ''' <returns>Arreglo de valores integer</returns>
    ''' <remarks></remarks>
    Public Shared Function SortNumericArray(ByVal Array() As Integer) As Integer()

        Dim I, J As Integer
        Dim Tam As Integer
        Dim Aux As Integer

        Tam = UBound(Array) - LBound(Array) + 1
        ' As in SortNumericArray1, index 0 of the result stays 0 and the sorted values sit at 1 to
        ' Tam.
        Dim ArraySort(Tam) As Integer

        For I = 1 To Tam
            ArraySort(I) = Array(I - 1)
        Next I

        For I = 1 To Tam
            For J = 1 To Tam
                Aux = ArraySort(I)
                If (Aux < ArraySort(J)) Then 'Verifica el tipo de orden
                    ArraySort(I) = ArraySort(J)
                    ArraySort(J) = Aux
                End If
            Next
        Next

        SortNumericArray = ArraySort

    End Function

    ''' <summary>
    ''' Suma el contenido de un arreglo
    ''' </summary>
    ''' <param name="Array">Arreglo a evaluar</param>
    ''' <returns>Suma total de arreglo</returns>
    ''' <remarks></remarks>
    Public Shared Function SumNumericArray(ByVal Array As Double()) As Double

        Dim Index As Integer
        Dim Count As Double

        For Index = LBound(Array) To UBound(Array)

            Count += Array(Index)

        Next Index

        ' An empty array returns 0.
        Return Count

    End Function

    ''' <summary>
    ''' Suma un array Long
    ''' </summary>
    ''' <param name="Array">Arreglo a evaluar</param>
    ''' <returns>suma total del arreglo</returns>
    ''' <remarks></remarks>
    Public Shared Function SumNumericArray(ByVal Array As Long()) As Long

        Dim Index As Integer
        Dim Count As Long

        For Index = LBound(Array) To UBound(Array)

            Count += Array(Index)

        Next Index

        Return Count

    End Function

    ''' <summary>
    ''' Suma un arreglo Integer
    ''' </summary>
    ''' <param name="Array">Arreglo a evaluar</param>
    ''' <returns>Suma del arreglo</returns>
    ''' <remarks></remarks>
    Public Shared Function SumNumericArray(ByVal Array As Integer()) As Integer

        Dim Index As Integer
        Dim Count As Integer

        For Index = LBound(Array) To UBound(Array)

            Count += Array(Index)

        Next Index

        Return Count

    End Function

End Class

End Namespace
