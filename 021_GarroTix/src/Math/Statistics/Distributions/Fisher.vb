' Models the F distribution, with its two degree-of-freedom parameters stored as Shape1 and Shape2
' without validation. Location and Scale exist only to match the shape of the other distribution
' classes: they always read NaN and discard writes. PDF computes the density directly from Gamma
' values and powers. A three-argument overload takes the two parameters explicitly. Negative X
' yields 0 in both forms.
Imports System.Drawing

Namespace Math.Statistics.Distributions

Public Class Fisher
    Inherits DistributionBase

    Dim mvarShape1 As Double
    Dim mvarShape2 As Double

    Public Sub New(ByVal Shape1 As Double, ByVal Shape2 As Double)
        ' Shape1 and Shape2 are stored unchecked, so zero or negative values reach the Gamma calls
        ' and powers in PDF.
        mvarShape1 = Shape1
        mvarShape2 = Shape2
    End Sub

    Public Property Location() As Double
        Get
            ' The Location getter returns NaN and the setter does nothing, so an assigned value is
            ' lost.
            Location = [Double].NaN
        End Get
        Set(ByVal Value As Double)

        End Set
    End Property

    Public Property Scale() As Double
        Get
            Scale = [Double].NaN
        End Get
        Set(ByVal Value As Double)

        End Set
    End Property

    Public Property Shape1() As Double
        Get
            Return mvarShape1
        End Get
        Set(ByVal Value As Double)
            mvarShape1 = Value
        End Set
    End Property

    Public Property Shape2() As Double
        Get
            Return mvarShape2
        End Get
        Set(ByVal Value As Double)
            mvarShape2 = Value
        End Set
    End Property

    Public Overrides ReadOnly Property Name() As String
        Get
            Name = "Fisher F"
        End Get
    End Property

    Public Overrides ReadOnly Property AlternativeNames() As Strings.StringCollection
        Get
            Dim mdlAlternativeNames As New Strings.StringCollection
            ' The list repeats the primary Name as its first entry and holds four names in all.
            mdlAlternativeNames.Add("Fisher F")
            mdlAlternativeNames.Add("Snedecor F")
            mdlAlternativeNames.Add("Fisher-Snedecor F")
            mdlAlternativeNames.Add("F")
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

        End Get
    End Property

    Public Overrides ReadOnly Property [Mod]() As Double
        Get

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

        End Get
    End Property

    Public Overrides ReadOnly Property Quartile3() As Double
        Get

        End Get
    End Property

    Public Overrides Function MinCriticalValue(ByVal Percents As Double) As Double

    End Function

    Public Overrides Function MaxCriticalValue(ByVal Percents As Double) As Double

    End Function

    Public Overrides Function PDF(ByVal X As Double) As Double
        Dim A, Y, Z As Double
        ' Negative X is outside the support, so the density is 0. X = 0 continues into the
        ' formula, where X^(Shape1/2-1) is 0, 1 or infinity as Shape1 is above, equal to or below
        ' 2.
        If X < 0 Then Return 0
        ' The numerator is d1^(d1/2)*d2^(d2/2)*Gamma((d1+d2)/2)*X^(d1/2-1), and the denominator is
        ' Gamma(d1/2)*Gamma(d2/2)*(d1*X+d2)^((d1+d2)/2). For d1 = d2 = 2 and X = 1 this gives 4/16
        ' = 0.25.
        Z = mvarShape1 ^ (mvarShape1 / 2) * mvarShape2 ^ (mvarShape2 / 2)
        Z *= SpecialFunctions.Gamma((mvarShape1 + mvarShape2) / 2)
        Z *= X ^ (mvarShape1 / 2 - 1)
        A = SpecialFunctions.Gamma(mvarShape1 / 2) * SpecialFunctions.Gamma(mvarShape2 / 2)
        A *= (X * mvarShape1 + mvarShape2) ^ ((mvarShape1 + mvarShape2) / 2)
        Y = Z / A
        PDF = Y
    End Function

    ''' <summary>
    ''' C plays the role of Shape1 and D of Shape2. The computation is otherwise identical to the
    ''' instance PDF.
    ''' </summary>
    Public Overloads Function PDF(ByVal X As Double, ByVal C As Double, ByVal D As Double) As Double
        Dim A, Y, Z As Double
        If X < 0 Then Return 0
        Z = C ^ (C / 2) * D ^ (D / 2)
        Z *= SpecialFunctions.Gamma((C + D) / 2)
        Z *= X ^ (C / 2 - 1)
        A = SpecialFunctions.Gamma(C / 2) * SpecialFunctions.Gamma(D / 2)
        A *= (X * C + D) ^ ((C + D) / 2)
        Y = Z / A
        PDF = Y

    End Function

    Public Overrides Function CDF(ByVal X As Double) As Double

    End Function

    Public Overloads Function CDF(ByVal X As Double, ByVal C As Double, ByVal D As Double) As Double

    End Function

End Class

End Namespace
