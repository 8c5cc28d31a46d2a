' Evaluates gamma-family special functions in double precision, and every path runs through
' LnGamma, which sums a Lanczos series over the shared coefficient array C. Gamma, Beta, Factorial
' and LnFactorial exponentiate or combine LnGamma values, while IncompleteGamma scales its power
' series by LnGamma(A). Erf calls IncompleteGamma with A = 0.5, and InverseError inverts Erf by
' Newton steps. Factorials up to 20 come exactly from FactorialTable instead. The class keeps only
' read-only data and has a private constructor, so it is used through its Shared members.
Namespace Math.NumericLibrary1
Public Class SpecialFunctions


    Private Const MAX_ITERATIONS As Integer = 169

    ''' <summary>
    ''' Lanczos coefficients paired with G = 4.7421875 in LnGamma: C(0) is the constant term and
    ''' C(1) to C(14) divide X+1 to X+14, so the array length sets the loop bound.
    ''' </summary>
    Private Shared ReadOnly C() As Double = _
                        {0.9999999999999971, 57.15623566586292, _
                         -59.59796035547549, 14.136097974741746, _
                         -0.4919138160976202, 0.00003399464998481189, _
                         0.00004652362892704858, -0.00009837447530487956, _
                         0.0001580887032249125, -0.00021026444172410488, _
                         0.00021743961811521265, -0.0001643181065367639, _
                         0.00008441822398385275, -0.000026190838401581408, _
                         3.6899182659531625E-06}

    ''' <summary>
    ''' Exact N! for N from 0 to 20; 20! = 2432902008176640000 is the largest factorial that fits in
    ''' a Long, so larger N go through LnGamma.
    ''' </summary>
    Private Shared ReadOnly FactorialTable() As Long = _
                        {1, 1, 2, 6, 24, 120, 720, 5040, 40320, 362880, 3628800, _
                         39916800, 479001600, 6227020800, 87178291200, 1307674368000, _
                         20922789888000, 355687428096000, 6402373705728000, _
                         121645100408832000, 2432902008176640000}

    Private Sub New()
    End Sub

    Public Shared Function LnGamma(ByVal X As Double) As Double
        ' Any non-positive X, including negative non-integers, is rejected with NaN, so only the
        ' positive real axis is covered.
        If Double.IsNaN(X) Or X <= 0.0 Then     'Return NaN for invalid argument X.
            Return (0.0 / 0.0)
        Else                                        'Calculate result for valid argument X.
            Dim Series, XP, TE As Double
            Dim G As Double = 4.7421875
            Dim R As Integer
            'Calculate series.
            Series = 0.0
            For R = 1 To C.Length - 1
                Series += C(R) / (X + R)
            Next R
            Series += C(0)
            'Return result.
            XP = X + G + 0.5
            ' Computes ln Γ(X+1) from the Lanczos form, then subtracts Log(X) to get ln Γ(X);
            ' working in logs keeps large X finite, e.g. X = 200 gives about 857.9 where Γ itself
            ' would overflow.
            TE = (X + 0.5) * System.Math.Log(XP) - XP + 0.5 * System.Math.Log(2.0 * System.Math.PI) + _
                 System.Math.Log(Series) - System.Math.Log(X)
            Return TE
        End If
    End Function

    Public Shared Function Gamma(ByVal X As Double) As Double
        If Double.IsNaN(X) Or X <= 0.0 Then     'Return NaN for invalid argument X.
            Return (0.0 / 0.0)
        Else
            'Calculate result for  argument X.
            Return (System.Math.Exp(LnGamma(X)))
        End If
    End Function

    ''' <summary>
    ''' Returns the regularized lower incomplete gamma P(A, X), which is 0 at X = 0 and tends to 1
    ''' as X grows.
    ''' </summary>
    Public Shared Function IncompleteGamma( _
                ByVal A As Double, ByVal X As Double) As Double
        'Return NaN if arguments A or X are invalid.
        If Double.IsNaN(A) Or Double.IsNaN(X) Or A <= 0.0 Or X < 0.0 Then _
                    Return (0.0 / 0.0)
        'Return 0 or 1 for special cases.
        If X = 0.0 Then
            Return (0.0)
        ElseIf Double.IsPositiveInfinity(X) Then
            Return (1.0)
        End If
        'Declare variables.
        Dim Series, T As Double
        Dim R As Integer
        'Calculate series.
        T = 1.0 / A
        Series = T
        For R = 1 To MAX_ITERATIONS
            ' Each term is the previous one times X/(A+R), building X^R/(A(A+1)…(A+R)); while X
            ' exceeds A+R the terms still grow, so large X uses many of the steps.
            T *= X / (A + R)
            Series += T
            ' Double.Epsilon is the smallest positive subnormal, not the machine epsilon, so this
            ' early exit fires only once T underflows; otherwise all MAX_ITERATIONS terms are
            ' summed and control reaches the same scaling below.
            If System.Math.Abs(T) < Double.Epsilon Then _
                        Return (Series * System.Math.Exp(-X + A *
                        System.Math.Log(X) - LnGamma(A)))
        Next R
        ' Scales by X^A·e^(−X)/Γ(A), combined in the exponent so the power and exponential cannot
        ' overflow separately.
        Return (Series * System.Math.Exp(-X + A * System.Math.Log(X) - LnGamma(A)))
    End Function

    Public Shared Function Beta( _
                        ByVal P As Double, Q As Double) As Double
        ' Γ(P)Γ(Q)/Γ(P+Q) formed in log space; a non-positive P or Q gives NaN through LnGamma.
        Return System.Math.Exp(LnGamma(P) + LnGamma(Q) - LnGamma(P + Q))
    End Function

    Public Shared Function Erf(ByVal X As Double) As Double
        If Double.IsNaN(X) Then
            Return (0.0 / 0.0)
        ElseIf X = 0.0 Then
            Return (0.0)
        ElseIf Double.IsPositiveInfinity(X) Then
            Return (1.0)
        ElseIf Double.IsNegativeInfinity(X) Then
            Return (-1.0)
        ElseIf X < 0.0 Then
            ' Erf is odd, so negatives reuse the positive branch; Erf(x) = P(0.5, x²).
            Return (-IncompleteGamma(0.5, X * X))
        Else
            Return (IncompleteGamma(0.5, X * X))
        End If
    End Function

    Public Shared Function InverseError(ByVal X As Double) As Double
        If Double.IsNaN(X) Then
            Return (0.0 / 0.0)
        ElseIf X = 0.0 Then
            Return (0.0)
        ElseIf X = 1.0 Then
            ' X = 1 maps to positive infinity; negative X reach this through the mirror below, so
            ' −1 yields negative infinity.
            Return (1.0 / 0.0)
        ElseIf X < 0.0 Then
            Return (-InverseError(-X))
        Else
            Dim W, D As Double
            Dim R As Integer
            W = 0.0
            For R = 1 To MAX_ITERATIONS
                ' Newton step: D is the error in Erf divided by its derivative 2/√π·e^(−W²). From
                ' W = 0 with X = 0.5, D ≈ −0.443, so W moves to about 0.443, toward the root near
                ' 0.477.
                D = (Erf(W) - X) / (2.0 / System.Math.Sqrt(System.Math.PI) * System.Math.Exp(-W * W))
                ' Stops once D is too small to change W in double precision, or after
                ' MAX_ITERATIONS steps.
                If W - D = W Then Exit For
                W -= D
            Next R
            Return (W)
        End If
    End Function

    Public Shared Function Factorial(ByVal N As Integer) As Double
        'Return NaN for invalid argument N.
        If N < 0 Then
            Return (0.0 / 0.0)
        ElseIf N <= 20 Then
            Return (FactorialTable(N))
        Else
            ' Above 20 the value is approximate, and for N of 171 or more Exp overflows to
            ' PositiveInfinity.
            Return (System.Math.Exp(LnGamma(N + 1)))
        End If
    End Function

    Public Shared Function LnFactorial(ByVal N As Integer) As Double
        If N < 0 Then
            Return (0.0 / 0.0)
        ElseIf N <= 1 Then
            ' 0! and 1! are both 1, so their log is 0.
            Return (0.0)
        ElseIf N <= 20 Then
            Return (System.Math.Log(FactorialTable(N)))
        Else
            Return (LnGamma(N + 1))
        End If
    End Function

    Public Shared Function Binomial(ByVal N As Integer, ByVal K As Integer) As Double
        'Return binomial coefficient th specific to low ranges of N and K.
        If K = 0 Then
            Return (1.0)
        ElseIf K = 1 Then
            ' Small K use closed forms; branches are tested in order, so K = 0 wins over K = N
            ' when N = 0.
            Return (N)
        ElseIf K = N Then
            Return (1.0)
        ElseIf K = N + 1 Then
            Return (0.0)
        ElseIf K = 2 Then
            ' For N = 10, K = 2: 9·10/2 = 45.
            Return ((N - 1) * N / 2.0)
        ElseIf K = 3 Then
            Return ((N - 2) * (N - 1) * N / 6.0)
        ElseIf K = 4 Then
            Return ((N - 3) * (N - 2) * (N - 1) * N / 24.0)
        Else
            ' Rounds e^(ln N! − ln K! − ln(N−K)!) to the nearest integer; N = 10, K = 5 gives ln
            ' 3628800 − 2·ln 120 = ln 252, so 252.
            Return (System.Math.Floor(0.5 + System.Math.Exp(LnFactorial(N) - _
                    LnFactorial(K) - LnFactorial(N - K))))
        End If
    End Function

End Class

End Namespace
