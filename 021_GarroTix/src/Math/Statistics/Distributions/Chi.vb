' Chi distribution shifted by Location and stretched by Scale, with Shape held in (0, 100].
' Non-positive Shape becomes 1, Shape above 100 becomes 100, and a non-positive Scale becomes 1.
' Mean, variance, skew and kurtosis are built from Gamma(Shape/2) and Gamma((Shape+1)/2) supplied
' by SpecialFunctions. PDF and CDF are defined only for X above Location and work on z = (X -
' Location) / Scale. The four-argument overloads take location, scale and shape as arguments
' without the cap, and for shapes above 100 they delegate to a Normal instance instead of the
' closed form.
Option Explicit On

Imports GarroTix.Strings

Namespace Math.Statistics.Distributions

''' <summary>
''' Represents Chi distribution
''' </summary>
Public Class Chi : Inherits DistributionBase


    Private mvarLocation As Double
    Private mvarScale As Double
    Private mvarShape As Double


    Public Sub New(ByVal Location As Double, ByVal Scale As Double, ByVal Shape As Double)

        mvarLocation = Location

        If Scale > 0 Then
            mvarScale = Scale
        Else
            mvarScale = 1
        End If


        ' Shape is clamped into (0, 100], matching the 100 threshold that PDF and CDF branch on;
        ' 150 is stored as 100 and 0 as 1.
        If Shape > 0 Then
            If Shape <= 100 Then
                mvarShape = Shape
            Else
                mvarShape = 100
            End If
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

            If Value > 0 Then
                mvarScale = Value
            Else
                mvarScale = 1
            End If

        End Set
    End Property

    Public Property Shape() As Double
        Get
            Return mvarShape
        End Get
        Set(ByVal Value As Double)

            If Value > 0 Then
                If Value <= 100 Then
                    mvarShape = Value
                Else
                    mvarShape = 100
                End If
            Else
                mvarShape = 1
            End If

        End Set
    End Property


    Public Overrides ReadOnly Property Name() As String
        Get
            Return "Chi"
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

            Dim tvarNum As Double
            Dim tvarDen As Double

            ' Location plus sqrt(2) * Scale * Gamma((k + 1)/2) / Gamma(k/2); for k = 2 this is
            ' 1.4142 * 0.8862 ≈ 1.2533 times Scale.
            tvarNum = System.Math.Sqrt(2) * mvarScale * SpecialFunctions.Gamma((mvarShape + 1) / 2)
            tvarDen = SpecialFunctions.Gamma(mvarShape / 2)

            Return Location + tvarNum / tvarDen

        End Get
    End Property

    Public Overrides ReadOnly Property Median() As Double
        Get
            Return Double.NaN
        End Get
    End Property

    Public Overrides ReadOnly Property [Mod]() As Double
        Get
            ' Location plus Scale * sqrt(Shape - 1); for Shape below 1 the argument is negative
            ' and Math.Sqrt returns NaN.
            Return mvarLocation + mvarScale * System.Math.Sqrt(mvarShape - 1)
        End Get
    End Property

    Public Overrides ReadOnly Property Variance() As Double
        Get

            Dim tvarNum As Double
            Dim tvarDen As Double

            ' Scale squared times (k - 2 * (Gamma((k + 1)/2) / Gamma(k/2))^2); k = 2 gives 2 - 2 *
            ' 0.7854 = 0.4292 before scaling.
            tvarNum = 2 * System.Math.Pow(SpecialFunctions.Gamma((mvarShape + 1) / 2), 2)
            tvarDen = System.Math.Pow(SpecialFunctions.Gamma(mvarShape / 2), 2)

            Return System.Math.Pow(mvarScale, 2) * (mvarShape - tvarNum / tvarDen)

        End Get
    End Property

    Public Overrides ReadOnly Property Skew() As Double
        Get

            Dim tvarNum As Double
            Dim tvarDen As Double

            ' The denominator rebuilds the bracket k - 2 * (Gamma ratio)^2 that Variance uses,
            ' without Scale, raises it to 1.5 and multiplies by Gamma(k/2)^3 to match the Gamma
            ' powers in the numerator, so the result does not depend on Location or Scale.
            tvarNum = 4 * System.Math.Pow(SpecialFunctions.Gamma((mvarShape + 1) / 2), 3)
            tvarNum += System.Math.Pow(SpecialFunctions.Gamma(mvarShape / 2), 2) * (2 * SpecialFunctions.Gamma((mvarShape + 3) / 2) - 3 * mvarShape * SpecialFunctions.Gamma((mvarShape + 1) / 2))

            tvarNum = System.Math.Sqrt(2) * tvarNum

            tvarDen = 2 * System.Math.Pow(SpecialFunctions.Gamma((mvarShape + 1) / 2), 2) / System.Math.Pow(SpecialFunctions.Gamma(mvarShape / 2), 2)
            tvarDen = mvarShape - tvarDen

            tvarDen = System.Math.Pow(SpecialFunctions.Gamma(mvarShape / 2), 3) * Standard.Power(tvarDen, 1.5)

            Return tvarNum / tvarDen

        End Get
    End Property

    Public Overrides ReadOnly Property Kurtosis() As Double
        Get

            Dim tvarNum As Double
            Dim tvarDen As Double

            ' Numerator and denominator are multiplied through by powers of Gamma(k/2) so that no
            ' Gamma ratio is formed; the denominator (k * Gamma(k/2)^2 - 2 * Gamma((k + 1)/2)^2)^2
            ' equals the variance bracket squared times Gamma(k/2)^4.
            tvarNum = 2 * mvarShape * (1 - mvarShape) * System.Math.Pow(SpecialFunctions.Gamma(mvarShape / 2), 4)
            tvarNum -= 24 * System.Math.Pow(SpecialFunctions.Gamma((mvarShape + 1) / 2), 4)
            tvarNum += 8 * (2 * mvarShape - 1) * System.Math.Pow(SpecialFunctions.Gamma(mvarShape / 2), 2) * System.Math.Pow(SpecialFunctions.Gamma((mvarShape + 1) / 2), 2)

            tvarDen = mvarShape * System.Math.Pow(SpecialFunctions.Gamma(mvarShape / 2), 2) - 2 * System.Math.Pow(SpecialFunctions.Gamma((mvarShape + 1) / 2), 2)
            tvarDen = System.Math.Pow(tvarDen, 2)

            Return tvarNum / tvarDen

        End Get
    End Property

    Public Overrides ReadOnly Property Quartile1() As Double
        Get
            Return Double.NaN
        End Get
    End Property

    Public Overrides ReadOnly Property Quartile3() As Double
        Get
            Return Double.NaN
        End Get
    End Property

    Public Overrides Function MinCriticalValue(ByVal Percents As Double) As Double


    End Function

    Public Overrides Function MaxCriticalValue(ByVal Percents As Double) As Double


    End Function

    Public Overrides Function PDF(ByVal X As Double) As Double

        Dim d As Double
        Dim n As Double
        Dim m As Double
        Dim z As Double

        ' Scale and Shape are kept positive and at most 100 by the constructor and setters, so for
        ' an instance only X at or below Location produces NaN.
        If mvarScale > 0 And mvarShape > 0 Then

            If X > mvarLocation Then

                If mvarShape <= 100 Then
                    ' Density z^(k - 1) * exp(-z^2 / 2) / (Scale * Gamma(k/2) * 2^(k/2 - 1)); k =
                    ' 2 and z = 1 give 1 * exp(-0.5) / (Scale * 1 * 1) ≈ 0.6065 / Scale.
                    m = Standard.Power((X - mvarLocation) / mvarScale, mvarShape - 1)
                    d = Scale * SpecialFunctions.Gamma(mvarShape / 2) * Standard.Power(2, mvarShape / 2 - 1)
                    n = -1 / 2 * Standard.Power((X - mvarLocation) / mvarScale, 2)
                    z = m / d * System.Math.Exp(n)
                Else
                    z = Double.NaN
                End If
            Else
                z = Double.NaN
            End If
        Else
            z = Double.NaN
        End If

        Return z

    End Function

    ''' <summary>
    ''' A is the location, B the scale and C the shape, with no cap. For C above 100 the result
    ''' comes from a Normal built from A, B and C instead of the formula, so the method of calculation
    ''' switches at C = 100.
    ''' </summary>
    Public Overloads Function PDF(ByVal X As Double, ByVal A As Double, ByVal B As Double, ByVal C As Double) As Double

        Dim d As Double
        Dim n As Double
        Dim m As Double
        Dim z As Double

        Dim tvarND As Normal

        If B > 0 And C > 0 Then

            If X > A Then

                If C <= 100 Then
                    m = Standard.Power((X - A) / B, C - 1)
                    d = B * SpecialFunctions.Gamma(C / 2) * Standard.Power(2, C / 2 - 1)
                    n = -1 / 2 * Standard.Power((X - A) / B, 2)
                    z = m / d * System.Math.Exp(n)
                Else
                    ' The arguments given to Normal are A + B * sqrt(C - 0.5) and B / sqrt(2); for
                    ' C = 101 these are about A + 10.025 * B and 0.7071 * B.
                    tvarND = New Normal(A + B * System.Math.Sqrt(C - 0.5), B / System.Math.Sqrt(2))
                    z = tvarND.PDF(X)

                    tvarND = Nothing
                End If
            Else
                z = Double.NaN
            End If
        Else
            z = Double.NaN
        End If

        Return z

    End Function


    Public Overrides Function CDF(ByVal X As Double) As Double

        If mvarScale > 0 And mvarShape > 0 Then

            If X > mvarLocation Then

                If mvarShape <= 100 Then
                    ' Passes z^2 / 2 and then Shape / 2 to SpecialFunctions.GammaIncomplete, in
                    ' that order.
                    CDF = SpecialFunctions.GammaIncomplete(1 / 2 * Standard.Power((X - mvarLocation) / mvarScale, 2), mvarShape / 2)
                Else
                    CDF = Double.NaN
                End If
            Else
                CDF = Double.NaN
            End If
        Else
            CDF = Double.NaN
        End If

    End Function

    ''' <summary>
    ''' Like the overloaded PDF, this switches to a Normal built from A, B and C for C above 100.
    ''' </summary>
    Public Overloads Function CDF(ByVal X As Double, ByVal A As Double, ByVal B As Double, ByVal C As Double) As Double

        Dim tvarND As Normal

        If B > 0 And C > 0 Then

            If X > A Then

                If C <= 100 Then
                    ' Same argument order as CDF(X), with B as the scale and C as the shape.
                    CDF = SpecialFunctions.GammaIncomplete(1 / 2 * Standard.Power((X - A) / B, 2), C / 2)
                Else
                    tvarND = New Normal(A + B * System.Math.Sqrt(C - 0.5), B / System.Math.Sqrt(2))
                    CDF = tvarND.CDF(X)

                    tvarND = Nothing
                End If
            Else
                CDF = Double.NaN
            End If
        Else
            CDF = Double.NaN
        End If

    End Function


End Class

End Namespace
