' Holds location and scale for an extreme value distribution and supplies its name, alternative
' names and descriptive flags through the DistributionBase overrides. The constructor and the
' Scale setter store values exactly as given, with no positivity check or fallback to 1 as in the
' neighbouring classes. Scale may therefore be zero, negative or NaN.
Imports System.Drawing

Namespace Math.Statistics.Distributions

Public Class ExtremeValue
    Inherits DistributionBase

    Dim mvarLocation As Double
    Dim mvarScale As Double

    Public Sub New(ByVal Location As Double, ByVal Scale As Double)
        mvarLocation = Location
        ' Scale is stored unchecked, so New(0, -1) keeps -1.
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
            Name = "Extreme Value"
        End Get
    End Property

    Public Overrides ReadOnly Property AlternativeNames() As Strings.StringCollection
        Get
            Dim mdlAlternativeNames As New Strings.StringCollection
            mdlAlternativeNames.Add("")
            ' Each read builds a new collection holding one empty string. A caller that edits it
            ' does not change what the next read returns.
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
            ' Picture ignores Width and Height and returns Nothing, so callers must handle a
            ' missing image.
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

    End Function

    Public Overloads Function PDF(ByVal X As Double, ByVal A As Double, ByVal B As Double) As Double

    End Function

    Public Overrides Function CDF(ByVal X As Double) As Double

    End Function

    Public Overloads Function CDF(ByVal X As Double, ByVal A As Double, ByVal B As Double) As Double

    End Function

End Class

End Namespace
