' Models a location-scale Student t distribution, exposing its moments and evaluating its density
' and cumulative probability either from the instance's parameters or from parameters passed per
' call. The constructor and the Scale and Shape setters coerce their input: a non-positive scale
' becomes 1, a non-positive shape becomes 1, and a shape above 100 becomes 100. The instance
' methods therefore always see scale > 0 and 0 < shape <= 100. The four-argument PDF and CDF
' overloads take location, scale and shape as A, B and C and apply the same checks, but they hand
' shapes above 100 to a Normal with the same location and scale instead of capping them.
Option Explicit On

Imports GarroTix.Math.SpecialFunctions
Imports GarroTix.Strings
Imports System.Drawing
Imports System.Math
Imports GarroTix.Math.Statistics.Standard

Namespace Math.Statistics.Distributions

    Public Class Student
        Inherits DistributionBase

        ''' <summary>
        ''' Location centres the distribution, Scale stretches it, and Shape is the degrees of
        ''' freedom used in every formula below.
        ''' </summary>
        Private mvarLocation As Double
        Private mvarScale As Double
        Private mvarShape As Double

        ''' <summary>
        ''' For example, New(0, -3, 250) stores location 0, scale 1 and shape 100, and New(0, 2, 0)
        ''' stores shape 1.
        ''' </summary>
        Public Sub New(Location As Double, Scale As Double, Shape As Double)
            mvarLocation = Location
            If Scale > 0 Then mvarScale = Scale Else mvarScale = 1
            If Shape > 0 Then
                If Shape <= 100 Then mvarShape = Shape Else mvarShape = 100
            Else
                mvarShape = 1
            End If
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
                If value > 0 Then
                    If value <= 100 Then mvarShape = value Else mvarShape = 100
                Else
                    mvarShape = 1
                End If
            End Set
            Get
                Shape = mvarShape
            End Get
        End Property


        Public Overrides ReadOnly Property Name As String
            Get
                Return "Student T"
            End Get
        End Property

        Public Overrides ReadOnly Property AlternativeNames As StringCollection
            Get
                Dim Out As New StringCollection
                Out.Add("T")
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
        ''' Mean, median and mode all equal the location, because the density is symmetric about it
        ''' and peaks there.
        ''' </summary>
        Public Overrides ReadOnly Property Mean As Double
            Get
                Return mvarLocation
            End Get
        End Property

        Public Overrides ReadOnly Property Median As Double
            Get
                Return mvarLocation
            End Get
        End Property

        Public Overrides ReadOnly Property [Mod] As Double
            Get
                Return mvarLocation
            End Get
        End Property

        ''' <summary>
        ''' Computed as shape/(shape - 2) * scale^2; with shape 5 and scale 2 this is 5/3 * 4, about
        ''' 6.667.
        ''' </summary>
        Public Overrides ReadOnly Property Variance As Double
            Get
                Return mvarShape / (mvarShape - 2) * (mvarScale ^ 2)
            End Get
        End Property

        Public Overrides ReadOnly Property Skew As Double
            Get
                Return 0
            End Get
        End Property

        Public Overrides ReadOnly Property Kurtosis As Double
            Get
                Dim D As Double = mvarShape - 2
                Kurtosis = 3*(D^2*SpecialFunctions.Gamma(mvarShape/2-2)/4*SpecialFunctions.Gamma(mvarShape/2)-1)
            End Get
        End Property

        ''' <summary>
        ''' Quartiles are not computed here and report NaN.
        ''' </summary>
        Public Overrides ReadOnly Property Quartile1 As Double
            Get
                Return Double.NaN
            End Get
        End Property

        Public Overrides ReadOnly Property Quartile3 As Double
            Get
                Return Double.NaN
            End Get
        End Property

        Public Overrides Function MinCriticalValue(Percents As Double) As Double

        End Function

        Public Overrides Function MaxCriticalValue(Percents As Double) As Double

        End Function

        ''' <summary>
        ''' Evaluates Gamma((v+1)/2) / (scale * sqrt(pi*v) * Gamma(v/2)) * (1 + ((x - loc)/scale)^2
        ''' / v)^(-(v+1)/2), with A as the numerator, B as the normalising denominator and C as the
        ''' kernel. For location 0, scale 1, shape 1 at X = 0: A = Gamma(1) = 1, B = sqrt(pi) *
        ''' Gamma(0.5) = pi and C = 1, so the result is 1/pi, about 0.318.
        ''' </summary>
        Public Overrides Function PDF(X As Double) As Double
            Dim A, B, C, Y As Double
            If mvarScale > 0 Then
                If mvarShape > 0 Then
                    If mvarShape <= 100 Then
                        A = SpecialFunctions.Gamma((mvarShape + 1) / 2)
                        B = Scale * Sqrt(PI * mvarShape)
                        B = B * SpecialFunctions.Gamma(mvarShape / 2)
                        C = ((X - Location) / Scale) ^ 2 / mvarShape
                        C = 1 + C
                        C = Power(C, -1 * (mvarShape + 1) / 2)
                        PDF = (A / B) * C
                    Else
                        PDF = Double.NaN
                    End If
                Else
                    PDF = Double.NaN
                End If
            Else
                PDF = Double.NaN
            End If
        End Function

        ''' <summary>
        ''' Computes the same density as the instance PDF, with A as location, B as scale and C as
        ''' shape, so it works without changing the object's parameters; a non-positive scale or
        ''' shape returns NaN.
        ''' </summary>
        Public Overloads Function PDF(X As Double, A As Double, B As Double, C As Double) As Double
            Dim Gamma1, Gamma2, One, Sqr As Double
            Dim N As Normal

            If B > 0 Then
                If C > 0 Then
                    If C <= 100 Then
                        Gamma1 = SpecialFunctions.Gamma((C + 1) / 2)
                        Gamma2 = B * Sqrt(PI * C)
                        Gamma2 = Gamma2 * SpecialFunctions.Gamma(C / 2)
                        One = ((X - A) / B) ^ 2 / C
                        One = 1 + One
                        One = Power(One, -1 * (C + 1) / 2)
                        PDF = (Gamma1 / Gamma2) * One
                    Else
                        ' For a shape above 100, the t density is replaced by a Normal density
                        ' with mean A and the same scale, which the t approaches as the degrees of
                        ' freedom grow.
                        N = New Normal(A, B)
                        PDF = N.PDF(X)
                        N = Nothing
                    End If
                Else
                    PDF = Double.NaN
                End If
            Else
                PDF = Double.NaN
            End If
        End Function

        ''' <summary>
        ''' Standardises X to Z, then takes the incomplete beta at v/(v + Z^2) with parameters v/2
        ''' and 1/2, which the code treats as the probability of lying at least |Z| from the centre
        ''' in either tail. Half of it is the lower tail for Z &lt;= 0, and for Z &gt; 0 the
        ''' symmetric complement is taken. At X equal to the location, Z = 0 and the first argument
        ''' is 1, where a regularized incomplete beta is 1, giving 0.5.
        ''' </summary>
        Public Overrides Function CDF(X As Double) As Double
            Dim Z, Probability, One As Double
            If mvarScale > 0 Then
                If mvarShape > 0 Then
                    If (mvarShape <= 100) Then
                        Z = (X - mvarLocation) / (mvarScale)
                        Probability = BetaIncomplete(mvarShape / (mvarShape + Z ^ 2), mvarShape / 2, 0.5)
                        If Z <= 0 Then
                            CDF = 0.5 * Probability
                        Else
                            CDF = 1 - 0.5 * Probability
                        End If
                    Else
                        CDF = Double.NaN
                    End If
                Else
                    CDF = Double.NaN
                End If
            Else
                CDF = Double.NaN
            End If
        End Function

        ''' <summary>
        ''' Parameterised CDF with A, B and C as location, scale and shape. Shapes above 100 defer
        ''' to a Normal CDF with the same location and scale, and a non-positive scale or shape
        ''' gives NaN.
        ''' </summary>
        Public Overloads Function CDF(X As Double, A As Double, B As Double, C As Double) As Double
            Dim Z, Probability, Ris As Double
            Dim Norm As Normal

            If B > 0 Then
                If C > 0 Then
                    If C <= 100 Then
                        Z = (X - A) / B
                        Probability = BetaIncomplete(C / (C + Z ^ 2), C / 2, 0.5)
                        If Z <= 0 Then
                            CDF = 0.5 * Probability
                        Else
                            CDF = 1 - 0.5 * Probability
                        End If
                    Else
                        Norm = New Normal(A, B)
                        CDF = Norm.CDF(X)
                        Norm = Nothing
                    End If
                Else
                    CDF = Double.NaN
                End If
            Else
                CDF = Double.NaN
            End If

        End Function

    End Class

End Namespace
