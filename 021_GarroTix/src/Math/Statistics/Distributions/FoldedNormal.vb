' Models the distribution of |N|, where N is normal with mean Location and standard deviation
' Scale, and supplies its density and cumulative probability. Median, mode and both quartiles
' report NaN. Location and Scale are stored unchecked, so a zero or negative Scale reaches the
' divisions in PDF and CDF. Three-argument overloads take location and scale directly in place of
' the fields.
Imports System.Drawing

Namespace Math.Statistics.Distributions

Public Class FoldedNormal

    Inherits DistributionBase

    Dim mvarLocation As Double
    Dim mvarScale As Double

    Public Sub New(ByVal Location As Double, ByVal Scale As Double)
        mvarLocation = Location
        ' Unlike the Exponential and Gamma-type classes, Scale gets no fallback to 1 here.
        mvarScale = Scale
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

    Public Overrides ReadOnly Property Name() As String
        Get
            Name = "Folded Normal"
        End Get
    End Property

    Public Overrides ReadOnly Property AlternativeNames() As Strings.StringCollection
        Get
            Dim mdlAlternativeNames As New Strings.StringCollection
            mdlAlternativeNames.Add("")
            Return mdlAlternativeNames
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

    Public Overrides ReadOnly Property Picture(Optional ByVal Width As Integer = 128, Optional ByVal Height As Integer = 72) As Bitmap
        Get
            Return Nothing
        End Get
    End Property

    Public Overrides ReadOnly Property Mean() As Double
        Get

        End Get
    End Property

    Public Overrides ReadOnly Property Median() As Double
        Get
            Return [Double].NaN
        End Get
    End Property

    Public Overrides ReadOnly Property [Mod]() As Double
        Get
            Return [Double].NaN
        End Get
    End Property

    Public Overrides ReadOnly Property Variance() As Double
        Get

        End Get
    End Property

    Public Overrides ReadOnly Property Skew() As Double
        Get

        End Get
    End Property

    Public Overrides ReadOnly Property Kurtosis() As Double
        Get

        End Get
    End Property

    Public Overrides ReadOnly Property Quartile1() As Double
        Get
            Return [Double].NaN
        End Get
    End Property

    Public Overrides ReadOnly Property Quartile3() As Double
        Get
            Return [Double].NaN
        End Get
    End Property

    Public Overrides Function MinCriticalValue(ByVal Percents As Double) As Double

    End Function

    Public Overrides Function MaxCriticalValue(ByVal Percents As Double) As Double

    End Function

    Public Overrides Function PDF(ByVal X As Double) As Double
        Dim A, Y As Double
        ' The density is
        ' sqrt(2/pi)/Scale*cosh(Location*X/Scale^2)*exp(-(X^2+Location^2)/(2*Scale^2)), which is
        ' the sum of the normal densities at X and -X. With Location 0, Scale 1 and X 0 it gives
        ' sqrt(2/pi) ≈ 0.798.
        Y = 1 / mvarScale * System.Math.Sqrt(2 / System.Math.PI)
        ' PDF has no guard for negative X. Because cosh and X^2 are even in X when Location is
        ' fixed, the result for -X equals the result for X.
        Y *= System.Math.Cosh(mvarLocation * X / mvarScale ^ 2)
        A = (X ^ 2 + mvarLocation ^ 2) / mvarScale ^ 2
        A = -0.5 * A
        Y *= System.Math.Exp(A)
        PDF = Y
    End Function

    ''' <summary>
    ''' A is location and B is scale, with the same formula as the instance PDF and no parameter
    ''' checks.
    ''' </summary>
    Public Overloads Function PDF(ByVal X As Double, ByVal A As Double, ByVal B As Double) As Double
        Dim C, Y As Double
        Y = 1 / B * System.Math.Sqrt(2 / System.Math.PI)
        Y *= System.Math.Cosh(A * X / B ^ 2)
        C = (X ^ 2 + A ^ 2) / B ^ 2
        C = -0.5 * C
        Y *= System.Math.Exp(C)
        PDF = Y
    End Function

    Public Overrides Function CDF(ByVal X As Double) As Double
        Dim Y As Double
        ' Negative X returns 0 before any division. X = 0 gives StdNormalCDF(-Location/Scale)
        ' minus itself, which is 0.
        If X < 0 Then Return 0
        ' The result is the normal mass between -X and X, as the difference of two standardized
        ' CDF values. For Location 0, Scale 1 and X 1 it is about 0.841 - 0.159 = 0.683.
        Y = SpecialFunctions.StdNormalCDF((X - mvarLocation) / mvarScale)
        Y -= SpecialFunctions.StdNormalCDF((-X - mvarLocation) / mvarScale)
        CDF = Y
    End Function

    Public Overloads Function CDF(ByVal X As Double, ByVal A As Double, ByVal B As Double) As Double
        Dim Y As Double
        If X < 0 Then Return 0
        Y = SpecialFunctions.StdNormalCDF((X - A) / B)
        Y -= SpecialFunctions.StdNormalCDF((-X - A) / B)
        CDF = Y

    End Function

End Class

End Namespace
