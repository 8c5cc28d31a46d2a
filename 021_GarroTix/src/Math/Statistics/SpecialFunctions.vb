' Gathers the gamma-family functions again, alongside a beta-type series, a Bessel-type series,
' zeta sums, Erfc and the standard normal CDF. LnGamma is the hub: Gamma, Beta, LnFactorial and
' GammaIncomplete build on it, and Erf feeds both Erfc and StdNormalCDF. Importing Standard lets
' Bessel1 and Zeta call Power and Factorial681 unqualified. The series routines loop over a fixed
' range of about 170 terms and leave early when a term underflows or a value stops being finite.
Imports GarroTix.Math.Statistics.Standard

Namespace Math
Public Class SpecialFunctions

    Private Const ERR_CRITICAL_ARGUMENT As Double = 3.481353963319071
    Private Const ERR_CRITICAL_VALUE As Double = 0.999847504818
    Private Const MIN_RANGE_COUNT As Integer = 5
    Private Const MAX_ITERATIONS As Integer = 169

    ''' <summary>
    ''' Same Lanczos coefficients, used with G = 4.7421875 in LnGamma below.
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
    ''' Exact factorials 0! to 20!, read by LnFactorial.
    ''' </summary>
    Private Shared ReadOnly FactorialTable() As Long = _
                        {1, 1, 2, 6, 24, 120, 720, 5040, 40320, 362880, 3628800, _
                         39916800, 479001600, 6227020800, 87178291200, 1307674368000, _
                         20922789888000, 355687428096000, 6402373705728000, _
                         121645100408832000, 2432902008176640000}

    Public Shared Function Beta(ByVal P As Double, Q As Double) As Double
        ' Γ(P)Γ(Q)/Γ(P+Q) in log space, so large arguments do not overflow before the division.
        Return System.Math.Exp(LnGamma(P) + LnGamma(Q) - LnGamma(P + Q))
    End Function

    Public Shared Function BetaIncomplete(ByVal X As Double, ByVal A As Double, _
                                          ByVal B As Double) As Double
        Dim Numerator As Double
        Dim Denominator As Double
        Dim Series As Double
        Dim R As Integer
        Dim Z As Double
        'Calculate series.
        Series = 0.0
        ' Prefactor X^A·(1−X)^B, then divided by A·Beta(X, B); X ≤ 0 or B ≤ 0 makes Beta NaN, and
        ' that NaN carries through to the result.
        Denominator = System.Math.Pow(X, A) * System.Math.Pow(1.0 - X, B)
        Denominator /= A * Beta(X, B)
        For R = 0 To MAX_ITERATIONS
            ' Beta(A+B, R+1) shrinks as R grows; once it underflows to 0 the loop stops before
            ' dividing by it.
            Numerator = Beta(A + B, R + 1)
            If Numerator = 0.0 Then Exit For
            Series += System.Math.Pow(X, R + 1) * (Beta(A + 1.0, R + 1) / Numerator)
            ' An overflowing sum is clamped to Double.MaxValue or Double.MinValue and summation
            ' stops.
            If Double.IsInfinity(Series + 1.0) Then
                If Double.IsPositiveInfinity(Series + 1.0) Then
                    Series = Double.MaxValue
                ElseIf Double.IsNegativeInfinity(Series + 1.0) Then
                    Series = Double.MinValue
                End If
                Exit For
            End If
        Next R
        'Return result.
        Z = Denominator * (1.0 + Series)
        Return Z
    End Function

    Public Shared Function Bessel1(ByVal X As Double, ByVal A As Long) As Double
        Dim B As Double
        Dim KBR As Double
        Dim Denominator As Double
        Dim Series As Double
        Dim R As Integer
        'Calculate series.
        Series = 0.0
        For R = 0 To MAX_ITERATIONS
            ' Term R is Power(−1, R)·Power(X/2, A+2R) over Factorial681(R)·Gamma(R+A+1), so signs
            ' alternate.
            KBR = Power(-1, R) * Power(X / 2.0, A + 2 * R)
            Denominator = Factorial681(R) * Gamma(R + A + 1)
            ' A NaN or infinite denominator ends the sum; Gamma gives NaN when R+A+1 ≤ 0, so with
            ' A = −1 no term is ever added.
            If Not Double.IsInfinity(Denominator) And _
                                        Not Double.IsNaN(Denominator) Then
                B = KBR / Denominator
                ' A term that would make the sum infinite or NaN is dropped and the partial sum so
                ' far is returned.
                If Not Double.IsInfinity(Series + B) And _
                                        Not Double.IsNaN(Series + B) Then
                    Series += B
                Else
                    Exit For
                End If
            Else
                Exit For
            End If
        Next R
        'Return result.
        Return Series
    End Function

    Public Shared Function Binomial(ByVal N As Integer, ByVal K As Integer) As Double
        'Return binomial coefficient th specific to low ranges of N and K.
        If K = 0 Then
            Return (1.0)
        ElseIf K = 1 Then
            ' K = 1 returns N itself; branches run in order, so K = 0 wins over K = N when N = 0.
            Return (N)
        ElseIf K = N Then
            Return (1.0)
        ElseIf K = N + 1 Then
            Return (0.0)
        ElseIf K = 2 Then
            Return ((N - 1) * N / 2.0)
        ElseIf K = 3 Then
            Return ((N - 2) * (N - 1) * N / 6.0)
        ElseIf K = 4 Then
            Return ((N - 3) * (N - 2) * (N - 1) * N / 24.0)
        Else
            ' Rounds e^(ln N! − ln K! − ln(N−K)!) to the nearest integer, e.g. N = 7, K = 5: ln
            ' 5040 − ln 120 − ln 2 = ln 21, giving 21.
            Return (System.Math.Floor(0.5 + System.Math.Exp(LnFactorial(N) - _
                    LnFactorial(K) - LnFactorial(N - K))))
        End If
    End Function
    Public Shared Function Digamma(ByVal X As Double) As Double

    End Function

    Public Shared Function Erf(ByVal X As Double) As Double
        If Double.IsNaN(X) Then
            Return Double.NaN
        ElseIf X = 0.0 Then
            Return 0.0
        ElseIf Double.IsPositiveInfinity(X) Then
            Return 1.0
        ElseIf Double.IsNegativeInfinity(X) Then
            Return -1.0
        ElseIf X < 0.0 Then
            ' Erf is odd, and Erf(x) equals the regularized GammaIncomplete at A = 0.5 and x².
            Return -GammaIncomplete(0.5, X * X)
        Else
            Return GammaIncomplete(0.5, X * X)
        End If
    End Function

    Public Shared Function Erfc(ByVal X As Double) As Double
        ' Complement of Erf, so Erfc(0) = 1, Erfc(+∞) = 0 and NaN stays NaN.
        Return 1.0 - Erf(X)
    End Function

    Public Shared Function LnFactorial(ByVal N As Integer) As Double
        If N < 0 Then
            ' Negative N has no factorial, so NaN; otherwise ln N! comes from the table up to 20
            ' and from LnGamma(N+1) above that.
            Return (Double.NaN)
        ElseIf N <= 1 Then
            Return (0.0)
        ElseIf N <= 20 Then
            Return (System.Math.Log(FactorialTable(N)))
        Else
            Return (LnGamma(N + 1))
        End If
    End Function

    Public Shared Function LnGamma(ByVal X As Double) As Double
        'Declare variables.
        Dim Series, XP, TE As Double
        Dim G As Double = 4.7421875
        Dim R As Integer
        'Return NaN if argument X is invalid.
        If Double.IsNaN(X) Or X <= 0.0 Then Return (0.0 / 0.0)
        'Calculate result for valid argument X.
        Series = 0.0
        For R = 1 To C.Length - 1
            Series += C(R) / (X + R)
        Next R
        Series += C(0)
        XP = X + G + 0.5
        ' Lanczos form of ln Γ(X+1), then minus Log(X) for ln Γ(X); e.g. X = 5 gives about ln 24 ≈
        ' 3.178.
        TE = (X + 0.5) * System.Math.Log(XP) - XP + 0.5 * _
                                            System.Math.Log(2.0 * System.Math.PI) + _
                                            System.Math.Log(Series) - System.Math.Log(X)
        Return TE
    End Function

    Public Shared Function Gamma(ByVal X As Double) As Double
        If Double.IsNaN(X) Or X <= 0.0 Then       'Return NaN for invalid argument X.
            Return (0.0 / 0.0)
        Else                                                'Calculate result for  argument X.
            ' Exponentiates LnGamma, so Gamma(5) ≈ 24 up to rounding, and X above about 171.6
            ' overflows to PositiveInfinity.
            Return (System.Math.Exp(LnGamma(X)))
        End If
    End Function

    Public Shared Function GammaIncomplete(ByVal A As Double, ByVal X As Double) As Double
        Dim Series, T As Double
        Dim R As Integer
        'Return NaN if arguments A or X are invalid.
        If Double.IsNaN(A) Or Double.IsNaN(X) Or A <= 0.0 Or X < 0.0 Then _
                    Return (0.0 / 0.0)
        'Return 0 or 1 for special cases.
        If X = 0.0 Then
            Return (0.0)
        ElseIf Double.IsPositiveInfinity(X) Then
            Return (1.0)
        End If
        'Calculate series.
        T = 1.0 / A
        ' Sums X^R/(A(A+1)…(A+R)) starting from 1/A; the result is scaled by X^A·e^(−X)/Γ(A) to
        ' give the regularized P(A, X).
        Series = T
        For R = 1 To 169                                        'MAX_ITERATIONS
            T *= X / (A + R)
            Series += T
            ' Double.Epsilon is the smallest subnormal, so this exit fires only after T
            ' underflows; otherwise all 169 terms are summed.
            If System.Math.Abs(T) < Double.Epsilon Then _
                        Return (Series * System.Math.Exp(-X + A * _
                        System.Math.Log(X) - LnGamma(A)))
        Next R
        Return (Series * System.Math.Exp(-X + A * System.Math.Log(X) - LnGamma(A)))
    End Function

    Public Shared Function StdNormalCDF(ByVal X As Double) As Double
        'Calculate and return result.
        Dim A = X / System.Math.Sqrt(2)
        Dim B = 0.5 + 0.5 * Erf(A)
        Return B
    End Function

    Public Shared Function Zeta(ByVal X As Double) As Double
    Dim K As Integer
    Dim T As Double
    Dim Series As Double
    'Calculate series.
    Series = 0.0
    ' Select Case compares exact Double values, so only these integers get closed forms, e.g. X =
    ' 2 gives π²/6 ≈ 1.6449 and X = 0 gives −1/2.
    Select Case X
        Case 0.0
            Series = -1.0 / 2.0
        Case 2.0
            Series = System.Math.PI ^ 2 / 6.0
        Case 4.0
            Series = System.Math.PI ^ 4 / 90.0
        Case 6.0
            Series = System.Math.PI ^ 6 / 945.0
        Case 8.0
            Series = System.Math.PI ^ 8 / 9450.0
        Case 10.0
            Series = System.Math.PI ^ 10 / 93555.0
        Case Else
            ' Any other X uses the partial sum of Power(1/K, X) for K = 1 to 169, ending early if
            ' a term is infinite or NaN.
            For K = 1 To 169  'MAX_ITERATIONS
                T = Power(1.0 / K, X)
                If Not Double.IsInfinity(T) And Not Double.IsNaN(T) Then
                    Series += T
                Else
                    Exit For
                End If
            Next K
    End Select
    'Return result.
    Return Series
End Function
End Class
End Namespace
