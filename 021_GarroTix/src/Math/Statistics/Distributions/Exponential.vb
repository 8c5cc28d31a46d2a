' Models an exponential distribution shifted to start at Location, with Scale as its mean spread.
' It exposes closed-form moments and quartiles, a density and a cumulative probability through the
' DistributionBase overrides. The constructor and setter force Scale positive by using 1 for
' non-positive or NaN input. The three-argument PDF and CDF overloads take location and scale
' directly and bypass the fields. At and below Location the CDF returns 0, while the PDF returns
' NaN.
Imports System.Drawing

Namespace Math.Statistics.Distributions

Public Class Exponential
    Inherits DistributionBase

    Dim mvarLocation As Double
    Dim mvarScale As Double

    Public Sub New(ByVal Location As Double, ByVal Scale As Double)
        mvarLocation = Location
        If Scale > 0 Then mvarScale = Scale Else mvarScale = 1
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

    Public Overrides ReadOnly Property Name() As String
        Get
            Name = "Exponential"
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
            ' The mean is Location+Scale, so Location 3 and Scale 2 give 5.
            Mean = mvarLocation + mvarScale
        End Get
    End Property

    Public Overrides ReadOnly Property Median() As Double
        Get
            ' The median solves 1-exp(-(x-Location)/Scale)=0.5. With Location 0 and Scale 2 it is
            ' 2*ln 2 ≈ 1.386.
            Median = mvarLocation + mvarScale * System.Math.Log(2)
        End Get
    End Property

    Public Overrides ReadOnly Property [Mod]() As Double
        Get
            [Mod] = mvarLocation
        End Get
    End Property

    Public Overrides ReadOnly Property Variance() As Double
        Get
            Variance = mvarScale ^ 2
        End Get
    End Property

    Public Overrides ReadOnly Property Skew() As Double
        Get
            ' Skew 2 and kurtosis 6 are fixed for every location and scale, and 6 is the excess
            ' kurtosis.
            Skew = 2
        End Get
    End Property

    Public Overrides ReadOnly Property Kurtosis() As Double
        Get
            Kurtosis = 6
        End Get
    End Property

    Public Overrides ReadOnly Property Quartile1() As Double
        Get
            ' The quartiles solve the CDF for p=0.25 and p=0.75, giving Scale*ln(4/3) and Scale*ln
            ' 4 above Location. With Scale 1 they are about 0.288 and 1.386.
            Quartile1 = mvarLocation + mvarScale * System.Math.Log(4 / 3)
        End Get
    End Property

    Public Overrides ReadOnly Property Quartile3() As Double
        Get
            Quartile3 = mvarLocation + mvarScale * System.Math.Log(4)
        End Get
    End Property

    Public Overrides Function MinCriticalValue(ByVal Percents As Double) As Double

    End Function

    Public Overrides Function MaxCriticalValue(ByVal Percents As Double) As Double

    End Function

    Public Overrides Function PDF(ByVal X As Double) As Double
        If mvarScale > 0 Then
            ' The strict > means X equal to Location yields NaN instead of 1/Scale.
            If X > mvarLocation Then
                Dim A, B, Y As Double
                B = 1 / mvarScale
                A = (mvarLocation - X) / mvarScale
                ' Y = exp(-(X-Location)/Scale)/Scale. For Location 0, Scale 2 and X 2 it is
                ' 0.5*e^-1 ≈ 0.184.
                Y = B * System.Math.Exp(A)
                PDF = Y
            Else
                PDF = [Double].NaN
            End If
        Else
            PDF = [Double].NaN
        End If

    End Function

    ''' <summary>
    ''' A is location and B is scale. Non-positive B gives NaN with no fallback.
    ''' </summary>
    Public Overloads Function PDF(ByVal X As Double, ByVal A As Double, ByVal B As Double) As Double
        If B > 0 Then
            If X > A Then
                Dim C, D, Y As Double
                D = 1 / B
                C = (A - X) / B
                Y = D * System.Math.Exp(C)
                PDF = Y
            Else
                PDF = [Double].NaN
            End If
        Else
            PDF = [Double].NaN
        End If

    End Function

    Public Overrides Function CDF(ByVal X As Double) As Double
        If mvarScale > 0 Then
            ' The CDF is 0 at or below Location.
            If X > mvarLocation Then
                Dim A, Y As Double
                A = (mvarLocation - X) / mvarScale
                ' For Location 0, Scale 2 and X 2 the result is 1-e^-1 ≈ 0.632.
                Y = 1 - System.Math.Exp(A)
                CDF = Y
            Else
                CDF = 0
            End If
        Else
            CDF = [Double].NaN
        End If


    End Function

    ''' <summary>
    ''' This is the same CDF with A as location and B as scale. X at or below A returns 0.
    ''' </summary>
    Public Overloads Function CDF(ByVal X As Double, ByVal A As Double, ByVal B As Double) As Double
        If B > 0 Then
            If X > A Then
                Dim C, Y As Double
                C = (A - X) / B
                Y = 1 - System.Math.Exp(C)
                CDF = Y
            Else
                CDF = 0
            End If
        Else
            CDF = [Double].NaN
        End If

    End Function
End Class

End Namespace
