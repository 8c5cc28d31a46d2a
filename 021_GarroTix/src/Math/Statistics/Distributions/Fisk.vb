' Models the log-logistic (Fisk) distribution shifted to start above Location, with density and
' cumulative probability in closed form. Scale falls back to 1 when not positive. The constructor
' and setter hold Shape in (0, 100], turning non-positive or NaN values into 1 and larger values
' into 100. The instance PDF and CDF recheck Shape <= 100, while the four-argument overloads take
' location, scale and shape directly without clamping. For X at or below Location, both forms of
' PDF and CDF return NaN.
Imports System.Drawing

Namespace Math.Statistics.Distributions

Public Class Fisk
    Inherits DistributionBase

    Dim mvarLocation As Double
    Dim mvarScale As Double
    Dim mvarShape As Double

    Public Sub New(ByVal Location As Double, ByVal Scale As Double, ByVal Shape As Double)
        mvarLocation = Location
        If Scale > 0 Then mvarScale = Scale Else mvarScale = 1
        ' A Shape of 150 becomes 100, and 0, -2 or NaN become 1.
        If Shape > 0 Then
            If Shape <= 100 Then
                mvarShape = Shape
            Else
                mvarShape = 100
            End If
        Else
            mvarShape = 1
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
            If Value > 0 Then mvarScale = Value Else mvarScale = 1
        End Set
    End Property

    Public Property Shape() As Double
        Get
            Return mvarShape
        End Get
        Set(ByVal Value As Double)
            If Value > 0 Then
                If Value <= 100 Then
                    mvarShape = Value
                Else
                    mvarShape = 100
                End If
            Else
                mvarShape = 1
            End If
        End Set
    End Property

    Public Overrides ReadOnly Property Name() As String
        Get
            Name = "Fisk"
        End Get
    End Property

    Public Overrides ReadOnly Property AlternativeNames() As Strings.StringCollection
        Get
            Dim mdlAlternativeNames As New Strings.StringCollection
            ' This is the only extra name, so the collection has one entry.
            mdlAlternativeNames.Add("Log Logistic")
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
        ' The strict X > Location keeps z=(X-Location)/Scale positive. That matters because z is
        ' raised to Shape-1, which is negative when Shape is below 1.
        If mvarScale > 0 And mvarShape > 0 And X > mvarLocation Then
            If mvarShape <= 100 Then
                Dim A, B, Y As Double
                ' The density is Shape/Scale*z^(Shape-1)/(1+z^Shape)^2. At z = 1 the denominator
                ' is 4, so Location 0, Scale 2, Shape 3 and X 2 give 3/2*1/4 = 0.375.
                B = mvarShape / mvarScale * GarroTix.Math.Statistics.Standard.Power((X - mvarLocation) / mvarScale, mvarShape - 1)
                A = (1 + GarroTix.Math.Statistics.Standard.Power((X - mvarLocation) / mvarScale, mvarShape)) ^ 2
                Y = B / A
                PDF = Y
            Else
                PDF = [Double].NaN
            End If
        Else
            PDF = [Double].NaN
        End If

    End Function

    ''' <summary>
    ''' Stateless overload where A is location, B is scale and C is shape. No clamping happens, so C
    ''' over 100 goes into the formula as given.
    ''' </summary>
    Public Overloads Function PDF(ByVal X As Double, ByVal A As Double, ByVal B As Double, ByVal C As Double) As Double
        If B > 0 And C > 0 And X > A Then
            Dim D, E, F As Double
            E = C / B * GarroTix.Math.Statistics.Standard.Power((X - A) / B, C - 1)
            D = (1 + GarroTix.Math.Statistics.Standard.Power((X - A) / B, C)) ^ 2
            F = E / D
            PDF = F
        Else
            PDF = [Double].NaN
        End If

    End Function

    Public Overrides Function CDF(ByVal X As Double) As Double
        If mvarScale > 0 And mvarShape > 0 And X > mvarLocation Then
            If mvarShape <= 100 Then
                Dim Y As Double
                ' 1-1/(1+z^Shape) equals z^Shape/(1+z^Shape), which is 0.5 at z = 1, so
                ' Location+Scale is the median. For Location 0, Scale 1, Shape 2 and X 2 the
                ' result is 1-1/5 = 0.8.
                Y = 1 - 1 / (1 + GarroTix.Math.Statistics.Standard.Power((X - mvarLocation) / mvarScale, mvarShape))
                CDF = Y
            Else
                CDF = [Double].NaN
            End If
        Else
            CDF = [Double].NaN
        End If

    End Function

    Public Overloads Function CDF(ByVal X As Double, ByVal A As Double, ByVal B As Double, ByVal C As Double) As Double
        ' A is location, B is scale and C is shape. X at or below A returns NaN, matching the
        ' instance CDF.
        If B > 0 And C > 0 And X > A Then
            Dim Y As Double
            Y = 1 - 1 / (1 + GarroTix.Math.Statistics.Standard.Power((X - A) / B, C))
            CDF = Y
        Else
            CDF = [Double].NaN
        End If

    End Function

End Class

End Namespace
