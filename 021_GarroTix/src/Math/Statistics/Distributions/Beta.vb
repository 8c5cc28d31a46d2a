' Four-parameter Beta distribution on the interval from Location to Scale, where Scale is the
' upper end rather than a width. The constructor and the Shape setters keep both shapes positive
' by replacing any non-positive value with 1, while Location and Scale are stored as given.
' Moments come from closed forms in the four fields. PDF evaluates the Gamma-function density and
' CDF rescales X to a fraction of the interval before calling SpecialFunctions.BetaIncomplete. The
' five-argument PDF and CDF overloads repeat the same calculations with parameters passed in and
' ignore the instance fields.
Option Explicit On

Imports GarroTix.Math.Statistics
Imports GarroTix.Math.Algebra
Imports GarroTix.Math
Imports GarroTix.Strings
Imports System.Drawing


Namespace Math.Statistics.Distributions


''' <summary>
''' Represents Beta distribution
''' </summary>
Public Class Beta

    Inherits DistributionBase


    Private mvarLocation As Double
    ''' <summary>
    ''' Upper end of the support, not a spread: every formula uses Scale - Location as the interval
    ''' width, and PDF only gives numbers for X between Location and Scale.
    ''' </summary>
    Private mvarScale As Double
    Private mvarShape1 As Double
    Private mvarShape2 As Double


    Public Sub New(ByVal Location As Double, ByVal Scale As Double, _
                    ByVal Shape1 As Double, ByVal Shape2 As Double)

        mvarLocation = Location
        mvarScale = Scale

        ' Shapes of zero or below fall back to 1, so the shape test in PDF always passes for
        ' instances built through this constructor and the setters.
        If Shape1 > 0 Then
            mvarShape1 = Shape1
        Else
            mvarShape1 = 1
        End If

        If Shape2 > 0 Then
            mvarShape2 = Shape2
        Else
            mvarShape2 = 1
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

    Public Property Shape1() As Double
        Get
            Return mvarShape1
        End Get
        Set(ByVal Value As Double)

            If Value > 0 Then
                mvarShape1 = Value
            Else
                mvarShape1 = 1
            End If

        End Set
    End Property

    Public Property Shape2() As Double
        Get
            Return mvarShape2
        End Get
        Set(ByVal Value As Double)

            If Value > 0 Then
                mvarShape2 = Value
            Else
                mvarShape2 = 1
            End If

        End Set
    End Property


    Public Overrides ReadOnly Property Name() As String
        Get
            Return "Beta"
        End Get
    End Property

    Public Overrides ReadOnly Property AlternativeNames() As StringCollection
        Get

            ' A new collection is built on each call and returned with no entries.
            Dim tvarNames As New StringCollection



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
            ' Weighted average of the two ends with weights Shape2 and Shape1; Location 0, Scale
            ' 10 and shapes 2 and 3 give (0*3 + 10*2) / 5 = 4.
            Return (mvarLocation * mvarShape2 + mvarScale * mvarShape1) / (mvarShape1 + mvarShape2)
        End Get
    End Property

    Public Overrides ReadOnly Property Median() As Double
        Get
            Return Double.NaN
        End Get
    End Property

    Public Overrides ReadOnly Property [Mod]() As Double
        Get

            ' Both shapes equal to 1 is the flat case, where the denominator Shape1 + Shape2 - 2
            ' is zero and there is no single peak, so NaN is returned.
            If Shape1 = Shape2 And Shape1 = 1 Then
                Return Double.NaN
            Else
                Return (mvarLocation * (mvarShape2 - 1) + mvarScale * (mvarShape1 - 1)) / (mvarShape1 + mvarShape2 - 2)
            End If

        End Get
    End Property

    Public Overrides ReadOnly Property Variance() As Double
        Get
            ' Shape1*Shape2 times the squared width, over (sum + 1) times the squared sum of the
            ' shapes; shapes 1 and 1 on a unit interval give 1 / (3 * 4) = 1/12.
            Return mvarShape2 * mvarShape1 * System.Math.Pow(mvarScale - mvarLocation, 2) / ((mvarShape1 + mvarShape2 + 1) * System.Math.Pow(mvarShape1 + mvarShape2, 2))
        End Get
    End Property

    Public Overrides ReadOnly Property Skew() As Double
        Get

            Dim d As Double
            Dim a As Double

            ' d is the unit-interval variance expression raised to the power 1.5 and divides the
            ' skew numerator; equal shapes give 0 through the (Shape2 - Shape1) factor, and the
            ' result does not depend on Location or Scale.
            d = Standard.Power(mvarShape1 * mvarShape2 / ((mvarShape1 + mvarShape2 + 1) * System.Math.Pow(mvarShape1 + mvarShape2, 2)), 1.5)
            a = 2 * mvarShape1 * mvarShape2 * (mvarShape2 - mvarShape1) / _
                  (System.Math.Pow(mvarShape1 + mvarShape2, 3) * (mvarShape1 + mvarShape2 + 1) * (mvarShape1 + mvarShape2 + 2) * d)

            Return a

        End Get
    End Property

    Public Overrides ReadOnly Property Kurtosis() As Double
        Get

            Dim n As Double
            Dim m As Double
            Dim a As Double

            ' Result is 3 * (n / m - 1); with both shapes 1, n = (3 + 2 - 1) * 3 = 12 and m = 1 *
            ' 1 * 4 * 5 = 20, giving 3 * (0.6 - 1) = -1.2.
            n = (System.Math.Pow(mvarShape1, 2) * (mvarShape2 + 2) + 2 * System.Math.Pow(mvarShape2, 2) + mvarShape1 * mvarShape2 * (mvarShape2 - 2)) * (mvarShape1 + mvarShape2 + 1)
            m = mvarShape1 * mvarShape2 * (mvarShape1 + mvarShape2 + 2) * (mvarShape1 + mvarShape2 + 3)

            a = 3 * (n / m - 1)
            Return a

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


    ''' <summary>
    ''' Density Gamma(s1 + s2) / (Gamma(s1) * Gamma(s2)) times (X - L)^(s1 - 1) * (U - X)^(s2 - 1),
    ''' over width^(s1 + s2 - 1), evaluated only strictly inside the interval; the endpoints and
    ''' anything outside return NaN rather than 0. Shapes 2 and 1 on 0..2 at X = 1 give n = 2, d = 1
    ''' * 1 * 4 = 4 and m = 1, so 0.5.
    ''' </summary>
    Public Overrides Function PDF(ByVal X As Double) As Double

        Dim d As Double
        Dim n As Double
        Dim m As Double
        Dim a As Double

        If Shape1 > 0 And Shape2 > 0 Then

            If X > mvarLocation And X < mvarScale Then

                n = SpecialFunctions.Gamma(mvarShape1 + mvarShape2)
                d = SpecialFunctions.Gamma(mvarShape1) * SpecialFunctions.Gamma(mvarShape2) * Standard.Power(mvarScale - mvarLocation, mvarShape1 + mvarShape2 - 1)
                m = Standard.Power(X - mvarLocation, mvarShape1 - 1) * Standard.Power(mvarScale - X, mvarShape2 - 1)
                a = m * (n / d)

            Else
                a = Double.NaN
            End If
        Else
            a = Double.NaN
        End If

        Return a

    End Function

    ''' <summary>
    ''' Same density as PDF(X) with A and B as lower and upper ends and C and D as shapes;
    ''' non-positive shapes give NaN here instead of being replaced by 1.
    ''' </summary>
    Public Overloads Function PDF(ByVal X As Double, ByVal A As Double, ByVal B As Double, ByVal C As Double, ByVal D As Double) As Double

        Dim w As Double
        Dim t As Double
        Dim z As Double

        If C > 0 And D > 0 Then

            If X > A And X < B Then

                t = SpecialFunctions.Gamma(C + D)
                w = SpecialFunctions.Gamma(C) * SpecialFunctions.Gamma(D) * Standard.Power(B - A, C + D - 1)
                z = Standard.Power(X - A, C - 1) * Standard.Power(B - X, D - 1)
                PDF = z * (t / w)

            Else
                PDF = Double.NaN
            End If
        Else
            PDF = Double.NaN
        End If

    End Function

    Public Overrides Function CDF(ByVal X As Double) As Double

        ' X becomes its fraction of the interval, so 7 on 5..15 becomes 0.2; there is no range
        ' check, so X outside the interval passes a fraction below 0 or above 1 to BetaIncomplete.
        CDF = SpecialFunctions.BetaIncomplete((X - mvarLocation) / (mvarScale - mvarLocation), mvarShape1, mvarShape2)

    End Function

    Public Overloads Function CDF(ByVal X As Double, ByVal A As Double, ByVal B As Double, ByVal C As Double, ByVal D As Double) As Double

        ' A and B are taken as the ends and C and D as the shapes, all used without adjustment.
        CDF = SpecialFunctions.BetaIncomplete((X - A) / (B - A), C, D)

    End Function


End Class

End Namespace
