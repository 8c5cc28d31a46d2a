' Distribution whose CDF is (1 + z^-Shape1)^-Shape2 with z = (X - Location) / Scale, defined only
' for X above Location. The constructor and setters replace a non-positive Scale, Shape1 or Shape2
' with 1 and cap Shape2 at 100, so the stored fields always satisfy the checks that PDF and CDF
' make. PDF(X) and CDF(X) read the fields, while the five-argument overloads take location, scale
' and both shapes as arguments and apply only the positivity checks, with no cap.
Option Explicit On

Imports GarroTix.Strings

Namespace Math.Statistics.Distributions

''' <summary>
''' Represents Burr distribution
''' </summary>
Public Class Burr : Inherits DistributionBase

    Private mvarLocation As Double
    Private mvarScale As Double
    Private mvarShape1 As Double
    Private mvarShape2 As Double


    Public Sub New(ByVal Location As Double, ByVal Scale As Double, ByVal Shape1 As Double, ByVal Shape2 As Double)

        mvarLocation = Location

        If Scale > 0 Then
            mvarScale = Scale
        Else
            mvarScale = 1
        End If


        If Shape1 > 0 Then
            mvarShape1 = Shape1
        Else
            mvarShape1 = 1
        End If


        ' Shape2 is clamped into (0, 100]: 250 is stored as 100 and -3 as 1; the Shape2 setter
        ' applies the same rule.
        If Shape2 > 0 Then
            If Shape2 <= 100 Then
                mvarShape2 = Shape2
            Else
                mvarShape2 = 100
            End If
        Else
            mvarShape2 = 1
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

    Public Property Shape1() As Double
        Get
            Return mvarShape1
        End Get
        Set(ByVal Value As Double)

            If Value > 0 Then
                mvarShape1 = Value
            Else
                mvarShape1 = 1
            End If

        End Set
    End Property

    Public Property Shape2() As Double
        Get
            Return mvarShape2
        End Get
        Set(ByVal Value As Double)

            If Value > 0 Then
                If Value <= 100 Then
                    mvarShape2 = Value
                Else
                    mvarShape2 = 100
                End If
            Else
                mvarShape2 = 1
            End If

        End Set
    End Property


    Public Overrides ReadOnly Property Name() As String
        Get
            Return ""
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
            Return False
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


        Dim D As Double
        Dim N As Double

        ' The constructor and setters keep these three values positive, so for an instance only X
        ' decides between a number and NaN, and X at or below Location gives NaN.
        If mvarScale > 0 And Shape1 > 0 And Shape2 > 0 Then

            If X > mvarLocation Then

                ' D is Shape1 * Shape2 / Scale times z^(-Shape1 - 1), and N multiplies it by (1 +
                ' z^-Shape1)^(-Shape2 - 1); with both shapes 1, Scale 1 and z = 1 this is 1 * 2^-2
                ' = 0.25.
                D = mvarShape1 * mvarShape2 / mvarScale * Standard.Power((X - mvarLocation) / mvarScale, -mvarShape1 - 1)
                N = D * Standard.Power(1 + Standard.Power((X - mvarLocation) / mvarScale, -mvarShape1), -mvarShape2 - 1)

            Else
                N = Double.NaN
            End If

        Else
            N = Double.NaN
        End If

        Return N

    End Function

    ''' <summary>
    ''' A is the location, B the scale, and C and D the shapes; the cap of 100 that Shape2 gets is
    ''' not applied to D here.
    ''' </summary>
    Public Overloads Function PDF(ByVal X As Double, ByVal A As Double, ByVal B As Double, ByVal C As Double, ByVal D As Double) As Double


        Dim E As Double
        Dim P As Double

        If B > 0 And C > 0 And D > 0 Then

            If X > A Then

                E = C * D / B * Standard.Power((X - A) / B, -C - 1)
                P = E * Standard.Power(1 + Standard.Power((X - A) / B, -C), -D - 1)

            Else
                P = Double.NaN
            End If

        Else
            P = Double.NaN
        End If

        Return P

    End Function


    ''' <summary>
    ''' When X - Location equals Scale, the inner term is 2 and the result is 2^(-Shape2), which
    ''' is 0.5 for Shape2 = 1.
    ''' </summary>
    Public Overrides Function CDF(ByVal X As Double) As Double


        If mvarScale > 0 And Shape1 > 0 And Shape2 > 0 Then

            If X > mvarLocation Then

                ' As X grows, z^-Shape1 falls toward 0, so the bracket tends to 1 and the result
                ' approaches 1.
                CDF = Standard.Power(1 + Standard.Power((X - mvarLocation) / mvarScale, -mvarShape1), -mvarShape2)

            Else
                CDF = Double.NaN
            End If
        Else
            CDF = Double.NaN
        End If

    End Function

    Public Overloads Function CDF(ByVal X As Double, ByVal A As Double, ByVal B As Double, ByVal C As Double, ByVal D As Double) As Double


        If B > 0 And C > 0 And D > 0 Then

            If X > A Then

                ' Same formula with A, B, C and D as location, scale and the two shapes; a
                ' non-positive B, C or D gives NaN.
                CDF = Standard.Power(1 + Standard.Power((X - A) / B, -C), -D)

            Else
                CDF = Double.NaN
            End If
        Else
            CDF = Double.NaN
        End If

    End Function


End Class

End Namespace
