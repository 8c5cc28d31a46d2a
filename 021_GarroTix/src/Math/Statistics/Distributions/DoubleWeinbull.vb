' Models a Weibull-type distribution mirrored about Location. It stores location, scale and shape,
' and reports moments, density and cumulative probability through the DistributionBase overrides.
' The constructor and the Scale and Shape setters replace any non-positive or NaN value with 1, so
' the stored parameters stay positive. PDF and CDF each have a four-argument overload that takes
' location, scale and shape directly, ignores the instance fields, and returns NaN when scale or
' shape is not positive. The CDF is closed form, while Variance relies on SpecialFunctions.Gamma.
Imports System.Drawing

Namespace Math.Statistics.Distributions

Public Class DoubleWeinbull
    Inherits DistributionBase

    Dim mvarLocation As Double
    Dim mvarScale As Double
    Dim mvarShape As Double

    Public Sub New(ByVal Location As Double, ByVal Scale As Double, ByVal Shape As Double)
        mvarLocation = Location
        ' Non-positive or NaN Scale and Shape become 1, so New(5, 0, -1) stores location 5, scale
        ' 1 and shape 1.
        If Scale > 0 Then mvarScale = Scale Else mvarScale = 1
        If Shape > 0 Then mvarShape = Shape Else mvarShape = 1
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
            If Value > 0 Then mvarScale = Value Else mvarScale = 1
        End Set
    End Property

    Public Property Shape() As Double
        Get
            Return mvarShape
        End Get
        Set(ByVal Value As Double)
            If Value > 0 Then mvarShape = Value Else mvarShape = 1
        End Set
    End Property

    Public Overrides ReadOnly Property Name() As String
        Get
            Name = "Double Weinbull"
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
            Return True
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
            Mean = mvarLocation
        End Get
    End Property

    Public Overrides ReadOnly Property Median() As Double
        Get
            Median = mvarLocation
        End Get
    End Property

    Public Overrides ReadOnly Property [Mod]() As Double
        Get
            [Mod] = Double.NaN
        End Get
    End Property

    Public Overrides ReadOnly Property Variance() As Double
        Get
            ' Variance is Gamma((Shape+2)/Shape)*Scale^2. For Shape 1 and Scale 2 it is Gamma(3)*4
            ' = 2*4 = 8.
            Variance = SpecialFunctions.Gamma((mvarShape + 2) / mvarShape) * (mvarScale ^ 2)
        End Get
    End Property

    Public Overrides ReadOnly Property Skew() As Double
        Get
            ' Skew is 0 because the density is mirrored about Location, which also makes Mean and
            ' Median equal Location.
            Skew = 0
        End Get
    End Property

    Public Overrides ReadOnly Property Kurtosis() As Double
        Get
            Kurtosis = Double.NaN
        End Get
    End Property

    Public Overrides ReadOnly Property Quartile1() As Double
        Get
            Quartile1 = [Double].NaN
        End Get
    End Property

    Public Overrides ReadOnly Property Quartile3() As Double
        Get
            Quartile3 = [Double].NaN
        End Get
    End Property

    Public Overrides Function MinCriticalValue(ByVal Percents As Double) As Double

    End Function

    Public Overrides Function MaxCriticalValue(ByVal Percents As Double) As Double

    End Function

    Public Overrides Function PDF(ByVal X As Double) As Double
        If mvarScale > 0 And mvarShape > 0 Then
            Dim A, B, Y As Double
            ' The density is Shape/(2*Scale)*|z|^(Shape-1)*exp(-|z|^Shape), where
            ' z=(X-Location)/Scale. The outer Abs keeps the factor non-negative whatever Power
            ' returns. For Shape 1 it reduces to exp(-|z|)/(2*Scale).
            B = mvarShape / (2 * mvarScale) * System.Math.Abs(GarroTix.Math.Statistics.Standard.Power(System.Math.Abs((X - mvarLocation) / mvarScale), mvarShape - 1))
            A = -1 * System.Math.Abs(GarroTix.Math.Statistics.Standard.Power(System.Math.Abs((X - mvarLocation) / mvarScale), mvarShape))
            Y = B * System.Math.Exp(A)
            PDF = Y
        Else
            PDF = [Double].NaN
        End If

    End Function

    ''' <summary>
    ''' A is location, B is scale and C is shape. Non-positive B or C returns NaN rather than being
    ''' replaced by 1.
    ''' </summary>
    Public Overloads Function PDF(ByVal X As Double, ByVal A As Double, ByVal B As Double, ByVal C As Double) As Double
        If B > 0 And C > 0 Then
            Dim D, E, F As Double
            E = C / (2 * B) * System.Math.Abs(GarroTix.Math.Statistics.Standard.Power(System.Math.Abs((X - A) / B), C - 1))
            D = -1 * System.Math.Abs(GarroTix.Math.Statistics.Standard.Power(System.Math.Abs((X - A) / B), C))
            F = E * System.Math.Exp(D)
            PDF = F
        Else
            PDF = [Double].NaN
        End If

    End Function

    Public Overrides Function CDF(ByVal X As Double) As Double
        If mvarScale > 0 And mvarShape > 0 Then
            Dim A, Y As Double
            ' A is -|z|^Shape. The lower side returns 0.5*exp(A) and the upper side 1-0.5*exp(A),
            ' so both give 0.5 at Location and head toward 0 and 1 in the tails. For Location 0,
            ' Scale 1, Shape 1 and X 1, the result is 1-0.5*e^-1 ≈ 0.816.
            A = -1 * System.Math.Abs(GarroTix.Math.Statistics.Standard.Power(System.Math.Abs((X - mvarLocation) / mvarScale), mvarShape))
            If X <= mvarLocation Then Y = 0.5 * System.Math.Exp(A) Else Y = 1 - 0.5 * System.Math.Exp(A)
            CDF = Y
        Else
            CDF = [Double].NaN
        End If
    End Function

    Public Overloads Function CDF(ByVal X As Double, ByVal A As Double, ByVal B As Double, ByVal C As Double) As Double
        If B > 0 And C > 0 Then
            Dim D, Y As Double
            ' This is the same two-branch form as the instance CDF, using A as location, B as
            ' scale and C as shape.
            D = -1 * System.Math.Abs(GarroTix.Math.Statistics.Standard.Power(System.Math.Abs((X - A) / B), C))
            If X <= A Then Y = 0.5 * System.Math.Exp(D) Else Y = 1 - 0.5 * System.Math.Exp(D)
            CDF = Y
        Else
            CDF = [Double].NaN
        End If
    End Function
End Class

End Namespace
