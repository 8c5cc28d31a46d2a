' Class Template implements the distribution its Name reports as Bradford, on the interval from
' Location to Scale, where Scale is the upper end and Shape is kept positive by replacing
' non-positive values with 1. Each moment and quartile comes from a closed form in c = Shape and k
' = ln(c + 1), with Scale - Location as the width. PDF and CDF compute c / ((c * (X - L) + U - L)
' * k) and ln(1 + c * (X - L) / (U - L)) / k strictly inside the interval and return NaN
' elsewhere. The four-argument overloads take L, U and c as A, B and C.
Option Explicit On

Imports GarroTix.Strings

Namespace Math.Statistics.Distributions

''' <summary>
''' Represents Bradford distribution
''' </summary>
Public Class Template : Inherits DistributionBase

    Private mvarLocation As Double
    ''' <summary>
    ''' Upper end of the support; the constructor and setter store it without checks.
    ''' </summary>
    Private mvarScale As Double
    Private mvarShape As Double


    Public Sub New(ByVal Location As Double, ByVal Scale As Double, ByVal Shape As Double)

        mvarLocation = Location
        mvarScale = Scale

        If Shape > 0 Then
            mvarShape = Shape
        Else
            mvarShape = 1
        End If

    End Sub


    Public Property Location() As Double
        Get
            Return mvarLocation
        End Get
        Set(ByVal Value As Double)
            mvarLocation = Value
        End Set
    End Property

    Public Property Scale() As Double
        Get
            Return mvarScale
        End Get
        Set(ByVal Value As Double)
            mvarScale = Value
        End Set
    End Property

    Public Property Shape() As Double
        Get
            Return mvarShape
        End Get
        Set(ByVal Value As Double)

            If Value > 0 Then
                mvarShape = Value
            Else
                mvarShape = 1
            End If

        End Set
    End Property


    Public Overrides ReadOnly Property Name() As String
        Get
            Return "Bradford"
        End Get
    End Property

    Public Overrides ReadOnly Property AlternativeNames() As StringCollection
        Get

            Dim tvarNames As New StringCollection

            tvarNames.Add("")

            Return tvarNames

        End Get
    End Property

    Public Overrides ReadOnly Property IsSimmetric() As Boolean
        Get
            Return False
        End Get
    End Property

    Public Overrides ReadOnly Property IsContinous() As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overrides ReadOnly Property Picture(Optional ByVal Width As Integer = 128, Optional ByVal Height As Integer = 72) As System.Drawing.Bitmap
        Get
            Return Nothing
        End Get
    End Property


    Public Overrides ReadOnly Property Mean() As Double
        Get

            Dim tvarLog As Double
            Dim tvarNum As Double
            Dim tvarDen As Double

            tvarLog = System.Math.Log(mvarShape + 1)
            ' With c = 1 on 0..1, k ≈ 0.6931 and the numerator is 1 + 0.6931 * (0 - 1) ≈ 0.3069,
            ' so the mean is 0.3069 / 0.6931 ≈ 0.4427.
            tvarNum = mvarShape * (mvarScale - mvarLocation) + tvarLog * (mvarLocation * (mvarShape + 1) - mvarScale)
            tvarDen = tvarLog * mvarShape

            Return tvarNum / tvarDen

        End Get
    End Property

    Public Overrides ReadOnly Property Median() As Double
        Get

            Dim tvarLog As Double
            Dim tvarNum As Double

            tvarLog = System.Math.Log(mvarShape + 1)
            ' Solves CDF = 0.5, where 1 + c * u = sqrt(c + 1) for the fraction u; c = 1 on 0..1
            ' gives (0 - 1 + 1.4142) / 1 ≈ 0.4142, where the CDF is ln(1.4142) / ln 2 = 0.5.
            tvarNum = mvarLocation * (mvarShape + 1) - mvarScale + (mvarScale - mvarLocation) * System.Math.Sqrt(mvarShape + 1)

            Return tvarNum / mvarShape

        End Get
    End Property

    Public Overrides ReadOnly Property [Mod]() As Double
        Get
            ' For positive Shape the density's denominator grows with X, so the density falls
            ' across the interval and is highest at Location.
            Return mvarLocation
        End Get
    End Property

    Public Overrides ReadOnly Property Variance() As Double
        Get

            Dim tvarLog As Double
            Dim tvarNum As Double
            Dim tvarDen As Double

            tvarLog = System.Math.Log(mvarShape + 1)
            ' Width squared times (c * (k - 2) + 2k), over 2 * k^2 * c; c = 1 on 0..1 gives 0.0794
            ' / 0.9609 ≈ 0.0826.
            tvarNum = System.Math.Pow(mvarScale - mvarLocation, 2) * (mvarShape * (tvarLog - 2) + 2 * tvarLog)
            tvarDen = 2 * System.Math.Pow(tvarLog, 2) * mvarShape

            Return tvarNum / tvarDen

        End Get
    End Property

    Public Overrides ReadOnly Property Skew() As Double
        Get

            Dim tvarLog As Double
            Dim tvarNum As Double
            Dim tvarDen As Double

            tvarLog = System.Math.Log(mvarShape + 1)

            ' Skew and Kurtosis depend only on Shape, and their denominators reuse the bracket c *
            ' (k - 2) + 2k from Variance.
            tvarNum = System.Math.Sqrt(2) * (12 * System.Math.Pow(mvarShape, 2) - 9 * tvarLog * mvarShape * (mvarShape + 2) + 2 * System.Math.Pow(tvarLog, 2) * (mvarShape * (mvarShape + 3) + 3))
            tvarDen = System.Math.Sqrt(mvarShape * _
                                (mvarShape * (tvarLog - 2) + 2 * tvarLog)) * (3 * mvarShape * (tvarLog - 2) + 6 * tvarLog)

            Return tvarNum / tvarDen

        End Get
    End Property

    Public Overrides ReadOnly Property Kurtosis() As Double
        Get

            Dim tvarLog As Double
            Dim tvarNum As Double
            Dim tvarDen As Double

            tvarLog = System.Math.Log(mvarShape + 1)

            tvarNum = System.Math.Pow(mvarShape, 3) * (tvarLog - 3) * (tvarLog * (3 * tvarLog - 16) + 24)
            tvarNum += 12 * tvarLog * System.Math.Pow(mvarShape, 2) * (tvarLog - 4) * (tvarLog - 3)
            tvarNum = tvarNum + 6 * mvarShape * System.Math.Pow(tvarLog, 2) * (3 * tvarLog - 14) + 12 * System.Math.Pow(tvarLog, 3)

            tvarDen = 3 * mvarShape * System.Math.Pow(mvarShape * (tvarLog - 2) + 2 * tvarLog, 2)

            Return tvarNum / tvarDen

        End Get
    End Property

    Public Overrides ReadOnly Property Quartile1() As Double
        Get

            Dim tvarNum As Double

            ' Quartile1 and Quartile3 solve CDF = 0.25 and 0.75 the same way Median does, with (c
            ' + 1)^0.25 and (c + 1)^0.75 in place of the square root; c = 1 on 0..1 gives Q1 ≈
            ' 0.1892.
            tvarNum = mvarLocation * (mvarShape + 1) - mvarScale + (mvarScale - mvarLocation) * Standard.Power(mvarShape + 1, 0.25)

            Return tvarNum / mvarShape

        End Get
    End Property

    Public Overrides ReadOnly Property Quartile3() As Double
        Get

            Dim tvarNum As Double

            tvarNum = mvarLocation * (mvarShape + 1) - mvarScale + (mvarScale - mvarLocation) * Standard.Power(mvarShape + 1, 0.75)

            Return tvarNum / mvarShape

        End Get
    End Property

    Public Overrides Function MinCriticalValue(ByVal Percents As Double) As Double


    End Function

    Public Overrides Function MaxCriticalValue(ByVal Percents As Double) As Double


    End Function


    Public Overrides Function PDF(ByVal X As Double) As Double


        Dim D As Double
        Dim N As Double

        If mvarShape > 0 Then

            If X > mvarLocation And X < mvarScale Then

                ' D grows from U - L at X = L to (c + 1) * (U - L) at X = U, so the density falls
                ' by a factor of c + 1 across the interval; c = 1 on 0..1 starts near 1 / ln 2 ≈
                ' 1.4427.
                D = mvarShape * (X - mvarLocation) + mvarScale - mvarLocation
                N = mvarShape / (D * System.Math.Log(mvarShape + 1))

            Else
                N = Double.NaN
            End If

        Else
            N = Double.NaN
        End If

        Return N

    End Function

    Public Overloads Function PDF(ByVal X As Double, ByVal A As Double, ByVal B As Double, ByVal C As Double) As Double

        Dim D As Double
        Dim N As Double

        ' A, B and C stand for lower end, upper end and shape; C is tested but not replaced by 1
        ' when non-positive.
        If C > 0 Then

            If X > A And X < B Then

                D = C * (X - A) + B - A
                N = C / (D * System.Math.Log(C + 1))

            Else
                N = Double.NaN
            End If

        Else
            N = Double.NaN
        End If

        Return N

    End Function

    Public Overrides Function CDF(ByVal X As Double) As Double

        Dim a As Double
        Dim b As Double

        If mvarShape > 0 Then

            If X > mvarLocation And X < mvarScale Then

                ' The argument of the first log runs from 1 to c + 1 across the interval, so
                ' dividing by ln(c + 1) maps the CDF onto 0..1; the endpoints themselves return
                ' NaN.
                a = System.Math.Log(1 + mvarShape * (X - mvarLocation) / (mvarScale - mvarLocation))
                b = System.Math.Log(mvarShape + 1)

                CDF = a / b

            Else
                CDF = Double.NaN
            End If
        Else
            CDF = Double.NaN
        End If

    End Function

    Public Overloads Function CDF(ByVal X As Double, ByVal A As Double, ByVal B As Double, ByVal C As Double) As Double

        Dim tvarNum As Double
        Dim tvarDen As Double

        If C > 0 Then

            If X > A And X < B Then

                tvarNum = System.Math.Log(1 + C * (X - A) / (B - A))
                tvarDen = System.Math.Log(C + 1)

                CDF = tvarNum / tvarDen

            Else
                CDF = Double.NaN
            End If
        Else
            CDF = Double.NaN
        End If

    End Function


End Class

End Namespace
