' Raised-cosine distribution centred on Location, supported on Location ± pi * Scale, with a
' non-positive Scale replaced by 1. Mean, median and mode all equal Location and skew is 0 because
' the density is symmetric about Location. Kurtosis and the quartile offset 0.8317 are fixed
' numbers that do not depend on the parameters. PDF and CDF return NaN outside the support and
' otherwise use (1 + cos z) / (2 * pi * Scale) and (pi + z + sin z) / (2 * pi) with z = (X -
' Location) / Scale. The three-argument overloads repeat these with A as location and B as scale.
Option Explicit On

Imports GarroTix.Strings

Namespace Math.Statistics.Distributions

''' <summary>
''' Represents Cosine distribution
''' </summary>
Public Class Cosine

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
            Return "Cosine"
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
            Return mvarLocation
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
            ' (pi^2 - 6) / 3 ≈ 1.2899, so Scale 2 gives a variance of about 5.16.
            Return (1 / 3) * (System.Math.PI ^ 2 - 6) * System.Math.Pow(mvarScale, 2)
        End Get
    End Property

    Public Overrides ReadOnly Property Skew() As Double
        Get
            Return 0
        End Get
    End Property

    Public Overrides ReadOnly Property Kurtosis() As Double
        Get
            Return -0.5938
        End Get
    End Property

    Public Overrides ReadOnly Property Quartile1() As Double
        Get
            ' 0.8317 is the z at which the CDF reaches 0.75: (3.1416 + 0.8317 + sin 0.8317) /
            ' 6.2832 ≈ (3.1416 + 0.8317 + 0.7390) / 6.2832 ≈ 0.75, and by symmetry -0.8317 gives
            ' 0.25.
            Return mvarLocation - 0.8317 * mvarScale
        End Get
    End Property

    Public Overrides ReadOnly Property Quartile3() As Double
        Get
            Return mvarLocation + 0.8317 * mvarScale
        End Get
    End Property

    Public Overrides Function MinCriticalValue(ByVal Percents As Double) As Double


    End Function

    Public Overrides Function MaxCriticalValue(ByVal Percents As Double) As Double


    End Function


    Public Overrides Function PDF(ByVal X As Double) As Double


        ' Both ends of the support are included, and at either end cos(±pi) = -1 makes the density
        ' 0.
        If X >= mvarLocation - System.Math.PI * mvarScale And _
            X <= mvarLocation + System.Math.PI * mvarScale Then

            ' At X = Location, cos 0 = 1 gives the peak 1 / (pi * Scale), about 0.318 for Scale 1.
            Return 1 / (2 * mvarScale * System.Math.PI) * (1 + System.Math.Cos((X - mvarLocation) / mvarScale))

        Else
            Return Double.NaN
        End If

    End Function

    Public Overloads Function PDF(ByVal X As Double, ByVal A As Double, ByVal B As Double) As Double


        ' B is used as given, without the replacement by 1 that the constructor and setter apply.
        If X >= A - System.Math.PI * B And _
            X <= A + System.Math.PI * B Then

            Return 1 / (2 * B * System.Math.PI) * (1 + System.Math.Cos((X - A) / B))

        Else
            Return Double.NaN
        End If

    End Function


    Public Overrides Function CDF(ByVal X As Double) As Double

        Dim d As Double
        Dim tvarSum As Double

        If X >= mvarLocation - System.Math.PI * mvarScale And _
            X <= mvarLocation + System.Math.PI * mvarScale Then

            d = 1 / (2 * System.Math.PI)

            ' The sum is 0 at the lower end (-pi + pi + sin(-pi)) and 2 * pi at the upper end, so
            ' the CDF runs from 0 to 1; z = 0 gives pi / (2 * pi) = 0.5.
            tvarSum = System.Math.PI + (X - mvarLocation) / mvarScale + System.Math.Sin((X - mvarLocation) / mvarScale)

            CDF = d * tvarSum

        Else
            ' Outside the support NaN is returned, not 0 or 1.
            CDF = Double.NaN
        End If

    End Function

    Public Overloads Function CDF(ByVal X As Double, ByVal A As Double, ByVal B As Double) As Double

        Dim d As Double
        Dim tvarSum As Double

        If X >= A - System.Math.PI * B And _
            X <= A + System.Math.PI * B Then

            d = 1 / (2 * System.Math.PI)

            tvarSum = System.Math.PI + (X - A) / B + System.Math.Sin((X - A) / B)

            CDF = d * tvarSum

        Else
            CDF = Double.NaN
        End If

    End Function


End Class

End Namespace
