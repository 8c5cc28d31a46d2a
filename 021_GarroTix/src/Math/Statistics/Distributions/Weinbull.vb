' Models a three-parameter continuous distribution with cumulative probability 1 - exp(-((x -
' location)/scale)^shape), giving closed-form moments and quantiles and evaluating its density and
' cumulative probability. The constructor and the Scale and Shape setters replace non-positive
' values with 1, so the instance members see a positive scale and shape; Location is stored as
' given. The moments are built from Gamma(1 + n/shape) for n = 1 to 4, written in the code as
' Gamma((shape + n)/shape). The four-argument PDF and CDF overloads take location, scale and shape
' as A, B and C per call.
Option Explicit On

Imports GarroTix.Math.SpecialFunctions
Imports GarroTix.Math.Statistics.Standard
Imports GarroTix.Strings
Imports std = GarroTix.Math.Statistics.Standard
Imports System.Drawing
Imports System.Math

Namespace Math.Statistics.Distributions

    Public Class Weinbull
        Inherits DistributionBase

        Private mvarLocation As Double
        Private mvarScale As Double
        Private mvarShape As Double

        Public Sub New(Location As Double, Scale As Double, Shape As Double)
            mvarLocation = Location
            If Scale > 0 Then mvarScale = Scale Else mvarScale = 1
            If Shape > 0 Then mvarShape = Shape Else mvarShape = 1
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
                If value > 0 Then mvarScale = value Else mvarScale = 1
            End Set
            Get
                Scale = mvarScale
            End Get
        End Property

        Public Property Shape() As Double
            Set(value As Double)
                If value > 0 Then mvarShape = value Else mvarShape = 1
            End Set
            Get
                Shape = mvarShape
            End Get
        End Property


        Public Overrides ReadOnly Property Name As String
            Get
                Return "Weinbull"
            End Get
        End Property

        Public Overrides ReadOnly Property AlternativeNames As StringCollection
            Get
                Dim Out As New StringCollection
                Out.Add("Frechet")
                Return Out
            End Get
        End Property

        Public Overrides ReadOnly Property IsSimmetric As Boolean
            Get
                Return False
            End Get
        End Property

        Public Overrides ReadOnly Property IsContinous As Boolean
            Get
                Return True
            End Get
        End Property

        Public Overrides ReadOnly Property Picture(Optional ByVal Width As Integer = 128, Optional ByVal Height As Integer = 72) As Bitmap
            Get
                Return Nothing
            End Get
        End Property

        ''' <summary>
        ''' Computed as location + scale * Gamma(1 + 1/shape); shape 1, scale 2 and location 0 give
        ''' 2 * Gamma(2) = 2.
        ''' </summary>
        Public Overrides ReadOnly Property Mean As Double
            Get
                Return mvarLocation + (mvarScale * SpecialFunctions.Gamma((mvarShape + 1) / mvarShape))
            End Get
        End Property

        ''' <summary>
        ''' Solves 1 - exp(-t^shape) = 1/2 to get t = ln(2)^(1/shape); shape 1 and scale 2 give 2 ln
        ''' 2, about 1.386 above the location.
        ''' </summary>
        Public Overrides ReadOnly Property Median As Double
            Get
                Dim A As Double = Log(2) ^ (1 / mvarShape)
                A = A * mvarScale
                Median = mvarLocation + A
            End Get
        End Property

        ''' <summary>
        ''' For shape &lt;= 1 the code returns the location itself. Above 1 the peak lies scale *
        ''' ((shape - 1)/shape)^(1/shape) past the location; for example, shape 2 and scale 1 give
        ''' sqrt(0.5), about 0.707.
        ''' </summary>
        Public Overrides ReadOnly Property [Mod] As Double
            Get
                Dim A As Double
                If mvarShape <= 1 Then
                    A = mvarLocation
                Else
                    A = ((mvarShape - 1) / mvarShape) ^ (1 / mvarShape)
                    A = A * mvarScale
                    A = A + mvarLocation
                End If
                Return A
            End Get
        End Property

        ''' <summary>
        ''' Computed as scale^2 * (Gamma(1 + 2/shape) - Gamma(1 + 1/shape)^2); shape 1 and scale 2
        ''' give 4 * (2 - 1) = 4.
        ''' </summary>
        Public Overrides ReadOnly Property Variance As Double
            Get
                Dim A As Double
                A = SpecialFunctions.Gamma((mvarShape + 2) / mvarShape)
                A = A - SpecialFunctions.Gamma((mvarShape + 1) / mvarShape) ^ 2
                A = A * mvarScale ^ 2
                Return A
            End Get
        End Property

        ''' <summary>
        ''' Third standardised moment, writing gn = Gamma(1 + n/shape). B is 2g1^3 - 3g1g2 + g3, and
        ''' A is the variance term g2 - g1^2 raised to the power 3/2. Shape 1 gives g1..g3 = 1, 2, 6
        ''' and so (2 - 6 + 6)/1 = 2.
        ''' </summary>
        Public Overrides ReadOnly Property Skew As Double
            Get
                Dim A, B As Double
                B = 2 * SpecialFunctions.Gamma((mvarShape + 1) / mvarShape) ^ 3
                B = B - 3 * SpecialFunctions.Gamma((mvarShape + 1) / mvarShape) * SpecialFunctions.Gamma((mvarShape + 2) / mvarShape)
                B = B + SpecialFunctions.Gamma((mvarShape + 3) / mvarShape)
                A = SpecialFunctions.Gamma((mvarShape + 2) / mvarShape)
                A = A - SpecialFunctions.Gamma((mvarShape + 1) / mvarShape) ^ 2
                A = A ^ 3
                A = Sqrt(A)
                Skew = B / A
            End Get
        End Property

        ''' <summary>
        ''' Excess kurtosis: the fourth central term -3g1^4 + 6g1^2g2 - 4g1g3 + g4 divided by the
        ''' squared variance term, minus 3. A is written as (g1^2 - g2)^2, which equals (g2 -
        ''' g1^2)^2. Shape 1 gives (-3 + 12 - 24 + 24)/1 - 3 = 6.
        ''' </summary>
        Public Overrides ReadOnly Property Kurtosis As Double
            Get

                Dim A, B As Double
                B = -3 * SpecialFunctions.Gamma((mvarShape + 1) / mvarShape) ^ 4
                B = B + 6 * SpecialFunctions.Gamma((mvarShape + 1) / mvarShape) ^ 2 * SpecialFunctions.Gamma((mvarShape + 2) / mvarShape)
                B = B - 4 * SpecialFunctions.Gamma((mvarShape + 1) / mvarShape) * SpecialFunctions.Gamma((mvarShape + 3) / mvarShape)
                B = B + SpecialFunctions.Gamma((mvarShape + 4) / mvarShape)
                A = SpecialFunctions.Gamma((mvarShape + 1) / mvarShape) ^ 2
                A = A - SpecialFunctions.Gamma((mvarShape + 2) / mvarShape)
                A = A ^ 2
                Kurtosis = B / A - 3

            End Get
        End Property

        ''' <summary>
        ''' Setting the cumulative probability to 1/4 gives exp(-t^shape) = 3/4, so t =
        ''' ln(4/3)^(1/shape); Quartile3 uses 3/4 and ln 4 in the same way. Shape 1 and scale 2 give
        ''' about 0.575 and 2.773.
        ''' </summary>
        Public Overrides ReadOnly Property Quartile1 As Double
            Get
                Dim A As Double = Log(4 / 3) ^ (1 / mvarShape)
                A = A * mvarScale
                Quartile1 = mvarLocation + A
            End Get
        End Property

        Public Overrides ReadOnly Property Quartile3 As Double
            Get
                Dim A As Double = Log(4) ^ (1 / mvarShape)
                A = A * mvarScale
                Quartile3 = mvarLocation + A
            End Get
        End Property

        Public Overrides Function MinCriticalValue(ByVal Percents As Double) As Double

        End Function

        Public Overrides Function MaxCriticalValue(ByVal Percents As Double) As Double

        End Function

        ''' <summary>
        ''' Density (shape/scale) * t^(shape - 1) * exp(-t^shape), with t = (X - location)/scale. X
        ''' must be above the location, otherwise NaN is returned. Location 0, scale 1 and shape 1
        ''' at X = 1 give 1 * exp(-1), about 0.368.
        ''' </summary>
        Public Overrides Function PDF(ByVal X As Double) As Double
            Dim A, B As Double
            If (mvarScale > 0) And (mvarShape > 0) And X > mvarLocation Then
                A = ((X - mvarLocation) / mvarScale)
                A = A ^ (mvarShape - 1)
                A = mvarShape / mvarScale * A
                ' In VB, ^ binds tighter than unary minus, so this is -(t^shape), not (-t)^shape.
                B = -((X - mvarLocation) / mvarScale) ^ mvarShape
                PDF = A * Exp(B)
            Else
                PDF = Double.NaN
            End If

        End Function

        ''' <summary>
        ''' Computes the same density with A, B and C as location, scale and shape, applying the
        ''' same positivity and X &gt; A checks.
        ''' </summary>
        Public Overloads Function PDF(ByVal X As Double, ByVal A As Double, ByVal B As Double, ByVal C As Double) As Double
            Dim F1, F2 As Double
            If (B > 0) And (C > 0) And X > A Then
                F1 = ((X - A) / B)
                F1 = F1 ^ (C - 1)
                F1 = C / B * F1
                F2 = -((X - A) / B) ^ C
                PDF = F1 * Exp(F2)
            Else
                PDF = Double.NaN
            End If
        End Function

        ''' <summary>
        ''' Computes 1 - exp(-t^shape) with t as in PDF; location 0, scale 1 and shape 1 at X = 1
        ''' give 1 - exp(-1), about 0.632. X at or below the location returns NaN.
        ''' </summary>
        Public Overrides Function CDF(ByVal X As Double) As Double
            Dim F1, F2 As Double
            If (mvarScale > 0) And (mvarShape > 0) And X > mvarLocation Then
                F1 = -((X - mvarLocation) / mvarScale) ^ (mvarShape)
                CDF = 1 - Exp(F1)
            Else
                CDF = Double.NaN
            End If

        End Function

        ''' <summary>
        ''' Per-call version with A, B and C as location, scale and shape. It raises t to C first
        ''' and negates inside Exp, which gives the same value as the instance CDF.
        ''' </summary>
        Public Overloads Function CDF(ByVal X As Double, ByVal A As Double, _
                ByVal B As Double, ByVal C As Double) As Double
            Dim F1, F2 As Double
            If (B > 0) And (C > 0) And X > A Then
                F1 = ((X - A) / B)
                F1 = F1 ^ C
                CDF = 1 - Exp(-F1)
            Else
                CDF = Double.NaN
            End If
        End Function

    End Class

End Namespace
