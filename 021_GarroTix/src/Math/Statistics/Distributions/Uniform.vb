' Models a continuous uniform distribution whose Location and Scale fields act as the lower and
' upper bounds of the interval. The moments, quartiles, density and cumulative probability are all
' derived from these two bounds. Neither the constructor nor the setters check the values, so
' callers supply Location below Scale. The three-argument PDF and CDF overloads take the bounds as
' A and B per call instead of reading them from the instance.
Option Explicit On

Imports GarroTix.Math.SpecialFunctions
Imports GarroTix.Strings
Imports std = GarroTix.Math.Statistics.Standard
Imports System.Drawing
Imports System.Math

Namespace Math.Statistics.Distributions

    Public Class Uniform
        Inherits DistributionBase

        Private mvarLocation As Double
        Private mvarScale As Double

        Public Sub New(Location As Double, Scale As Double)
            mvarLocation = Location
            mvarScale = Scale
        End Sub


        Public Property Location() As Double
            Set(value As Double)
                mvarLocation = value
            End Set
            Get
                Location = mvarLocation
            End Get
        End Property

        Public Property Scale() As Double
            Set(value As Double)
                mvarScale = value
            End Set
            Get
                Scale = mvarScale
            End Get
        End Property


        Public Overrides ReadOnly Property Name As String
            Get
                Return "Uniform"
            End Get
        End Property

        Public Overrides ReadOnly Property AlternativeNames As StringCollection
            Get
                Dim Out As New StringCollection
                Out.Add("Rectangular")
                Return Out
            End Get
        End Property

        Public Overrides ReadOnly Property IsSimmetric As Boolean
            Get
                Return True
            End Get
        End Property

        Public Overrides ReadOnly Property IsContinous As Boolean
            Get
                Return True
            End Get
        End Property

        Public Overrides ReadOnly Property Picture(Optional Width As Integer = 128, Optional Height As Integer = 72) As Bitmap
            Get
                Return Nothing
            End Get
        End Property

        ''' <summary>
        ''' Midpoint of the bounds, which is also the median; bounds 2 and 6 give 4.
        ''' </summary>
        Public Overrides ReadOnly Property Mean As Double
            Get
                Return (mvarLocation + mvarScale) / 2
            End Get
        End Property

        Public Overrides ReadOnly Property Median As Double
            Get
                Return (mvarLocation + mvarScale) / 2
            End Get
        End Property

        ''' <summary>
        ''' Every point in the interval is equally likely, so no single mode is reported and NaN is
        ''' returned.
        ''' </summary>
        Public Overrides ReadOnly Property [Mod] As Double
            Get
                Return Double.NaN
            End Get
        End Property

        ''' <summary>
        ''' Computed as (b - a)^2 / 12; bounds 2 and 6 give 16/12, about 1.333.
        ''' </summary>
        Public Overrides ReadOnly Property Variance As Double
            Get
                Return ((mvarScale - mvarLocation) ^ 2) / 12
            End Get
        End Property

        Public Overrides ReadOnly Property Skew As Double
            Get
                Return 0
            End Get
        End Property

        ''' <summary>
        ''' Excess kurtosis, a constant -1.2 (that is, -6/5) for any bounds.
        ''' </summary>
        Public Overrides ReadOnly Property Kurtosis As Double
            Get
                Return -1.2
            End Get
        End Property

        ''' <summary>
        ''' The quarter point a + (b - a)/4; bounds 2 and 6 give 3 here, and Quartile3 gives 5.
        ''' </summary>
        Public Overrides ReadOnly Property Quartile1 As Double
            Get
                Return (3 * mvarLocation + mvarScale) / 4
            End Get
        End Property

        Public Overrides ReadOnly Property Quartile3 As Double
            Get
                Return (mvarLocation + 3 * mvarScale) / 4
            End Get
        End Property

        Public Overrides Function MinCriticalValue(Percents As Double) As Double

        End Function

        Public Overrides Function MaxCriticalValue(Percents As Double) As Double

        End Function

        ''' <summary>
        ''' Returns the constant 1/(b - a) strictly inside the bounds and 0 elsewhere, including at
        ''' the endpoints themselves; bounds 2 and 6 give 0.25.
        ''' </summary>
        Public Overrides Function PDF(X As Double) As Double
            If mvarLocation < X And X < mvarScale Then
                PDF = 1 / (mvarScale - mvarLocation)
            Else
                PDF = 0
            End If
        End Function

        Public Overloads Function PDF(X As Double, A As Double, B As Double) As Double
            If A < X And X < B Then
                PDF = 1 / (B - A)
            Else
                PDF = 0
            End If
        End Function

        ''' <summary>
        ''' The fraction of the interval covered up to X; bounds 2 and 6 at X = 3 give 1/4 = 0.25.
        ''' </summary>
        Public Overrides Function CDF(X As Double) As Double
            CDF = (X - mvarLocation) / (mvarScale - mvarLocation)
        End Function

        Public Overloads Function CDF(X As Double, A As Double, B As Double) As Double
            CDF = (X - A) / (B - A)
        End Function

    End Class

End Namespace
