' Cauchy distribution given by a location and a positive scale; the constructor and the Scale
' setter turn a non-positive scale into 1. Mean, variance, skew and kurtosis are reported as NaN,
' while median and mode equal Location and the quartiles sit one Scale either side of it. PDF and
' CDF use the closed forms 1 / (Scale * pi * (1 + z^2)) and 1/2 + atan(z) / pi with z = (X -
' Location) / Scale. The three-argument overloads do the same with A as location and B as scale.
Option Explicit On

Imports GarroTix.Strings

Namespace Math.Statistics.Distributions

''' <summary>
''' Represents Cauchy distribution
''' </summary>
Public Class Cauchy

    Inherits DistributionBase


    Private mvarLocation As Double
    Private mvarScale As Double


    Public Sub New(ByVal Location As Double, ByVal Scale As Double)

        mvarLocation = Location

        If Scale > 0 Then
            mvarScale = Scale
        Else
            mvarScale = 1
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


    Public Overrides ReadOnly Property Name() As String
        Get
            Return "Cauchy"
        End Get
    End Property

    Public Overrides ReadOnly Property AlternativeNames() As StringCollection
        Get

            Dim tvarNames As New StringCollection

            tvarNames.Add("Lorentz")

            Return tvarNames

        End Get
    End Property

    Public Overrides ReadOnly Property IsSimmetric() As Boolean
        Get
            Return True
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
            Return Double.NaN
        End Get
    End Property

    Public Overrides ReadOnly Property Median() As Double
        Get
            Return mvarLocation
        End Get
    End Property

    Public Overrides ReadOnly Property [Mod]() As Double
        Get
            Return mvarLocation
        End Get
    End Property

    Public Overrides ReadOnly Property Variance() As Double
        Get
            Return Double.NaN
        End Get
    End Property

    Public Overrides ReadOnly Property Skew() As Double
        Get
            Return Double.NaN
        End Get
    End Property

    Public Overrides ReadOnly Property Kurtosis() As Double
        Get
            Return Double.NaN
        End Get
    End Property

    Public Overrides ReadOnly Property Quartile1() As Double
        Get
            ' Quartiles follow from the CDF: atan(1) = pi/4 gives 1/2 + 1/4 = 0.75 at Location +
            ' Scale, and atan(-1) gives 0.25 at Location - Scale.
            Return mvarLocation - mvarScale
        End Get
    End Property

    Public Overrides ReadOnly Property Quartile3() As Double
        Get
            Return mvarLocation + mvarScale
        End Get
    End Property

    Public Overrides Function MinCriticalValue(ByVal Percents As Double) As Double


    End Function

    Public Overrides Function MaxCriticalValue(ByVal Percents As Double) As Double


    End Function


    Public Overrides Function PDF(ByVal X As Double) As Double

        Dim d As Double
        Dim m As Double

        ' The density peaks at X = Location with value 1 / (Scale * pi), about 0.318 for Scale 1,
        ' and halves one Scale away because 1 + 1^2 = 2.
        d = mvarScale * System.Math.PI * (1 + System.Math.Pow((X - mvarLocation) / mvarScale, 2))
        m = 1 / d
        PDF = m

    End Function

    ''' <summary>
    ''' A is the location and B the scale, used as passed: a B of zero or below is not replaced by 1
    ''' as the constructor and setter do.
    ''' </summary>
    Public Overloads Function PDF(ByVal X As Double, ByVal A As Double, ByVal B As Double) As Double

        Dim d As Double
        Dim m As Double

        d = B * System.Math.PI * (1 + System.Math.Pow((X - A) / B, 2))
        m = 1 / d
        PDF = m

    End Function


    Public Overrides Function CDF(ByVal X As Double) As Double


        Dim d As Double
        Dim m As Double

        d = 1 / System.Math.PI * System.Math.Atan((X - mvarLocation) / mvarScale)
        ' In Visual Basic the / operator always yields a Double, so 1 / 2 is 0.5 and not an
        ' integer 0; X = Location gives atan(0) = 0 and a CDF of 0.5.
        m = 1 / 2 + d
        CDF = m


    End Function

    Public Overloads Function CDF(ByVal X As Double, ByVal A As Double, ByVal B As Double) As Double


        Dim d As Double
        Dim m As Double

        d = 1 / System.Math.PI * System.Math.Atan((X - A) / B)
        m = 1 / 2 + d
        CDF = m


    End Function


End Class

End Namespace
