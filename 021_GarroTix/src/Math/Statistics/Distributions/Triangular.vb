' Computes closed-form summary values of a triangular distribution from a lower limit, an upper
' limit and a mode, and evaluates its density and cumulative probability. Every statistic reads
' the three private fields directly, so a change made through a setter shows up on the next read
' with no recalculation step. PDF and CDF share one guard: they return NaN unless X lies between
' the limits and the mode is strictly below the upper limit. Their overloads apply the same
' formulas to parameters passed in and leave the fields untouched.
Option Explicit On

Imports GarroTix.Strings
Imports GarroTix.Orion.Core
Imports GarroTix.Math.Statistics.Standard
Imports System.Drawing
Imports System.Math

Namespace Math.Statistics.Distributions

    ''' <summary>
    ''' Implement the Triangular Distribution
    ''' </summary>
    Public Class Triangular
        Inherits DistributionBase


        ''' <summary>
        ''' Location is the lower limit, Scale the upper limit and Shape the mode. Mean averages the
        ''' three, and Mod returns Shape.
        ''' </summary>
        Private mvarLocation As Double
        Private mvarScale As Double
        Private mvarShape As Double


        ''' <summary>
        ''' Only Shape is compared with Scale; Location is stored without being checked against
        ''' either of them.
        ''' </summary>
        Public Sub New(Location As Double, Scale As Double, Shape As Double)
            mvarLocation = Location
            ' Example: Scale 4 with Shape 6 stores Shape 5 (Scale + 1); since PDF and CDF need the
            ' mode strictly below Scale, both then return NaN for every X.
            If Shape <= Scale Then
                mvarScale = Scale
                mvarShape = Shape
            Else
                mvarScale = Scale
                mvarShape = Scale + 1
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
                ' The check reads the current shape field, so the outcome depends on the order in
                ' which Scale and Shape are assigned.
                If mvarShape <= value Then
                    mvarScale = value
                Else
                    mvarScale = value
                    ' Example: with Shape currently 3, setting Scale to 2 stores Shape 3 (the new
                    ' Scale + 1), so the mode again sits above the upper limit.
                    mvarShape = value + 1
                End If
            End Set
            Get
                Scale = mvarScale
            End Get
        End Property

        Public Property Shape() As Double
            Set(value As Double)
                ' The check reads the current Scale, so when both change, set Scale before Shape.
                If value <= Scale Then
                    mvarShape = value
                Else
                    ' Example: with Scale 4, assigning 5 stores 6, not 5.
                    mvarShape = value + 1
                End If
            End Set
            Get
                Shape = mvarShape
            End Get
        End Property


        Public Overrides ReadOnly Property Name As String
            Get
                Return "Triangular"
            End Get
        End Property

        Public Overrides ReadOnly Property AlternativeNames As StringCollection
            Get
                Dim Out As New StringCollection
                Out.Add("")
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

        Public Overrides ReadOnly Property Picture(Optional Width As Integer = 128, Optional Height As Integer = 72) As Bitmap
            Get
                Return Nothing
            End Get
        End Property

        Public Overrides ReadOnly Property Mean As Double
            Get
                ' Example: limits 0 and 4 with mode 2 give (0 + 4 + 2) / 3 = 2.
                Return (mvarLocation + mvarScale + mvarShape) / 3
            End Get
        End Property

        Public Overrides ReadOnly Property Median As Double
            Get
                ' When the mode is at or right of the midpoint, the cumulative probability at the
                ' mode is at least 0.5, so the median is on the rising side at a + sqrt((b - a)(c
                ' - a) / 2); otherwise it is b - sqrt((b - a)(b - c) / 2). Example: 0, 4 and 2
                ' give 2; 0, 4 and 1 take the second branch, 4 - sqrt(6), about 1.551.
                Dim Ris, CheckValue As Double
                CheckValue = (mvarLocation + mvarScale) / 2
                If mvarShape >= CheckValue Then
                    Ris = 1 / Sqrt(2)
                    Ris = Ris * Sqrt((mvarScale - mvarLocation) * (mvarShape - mvarLocation))
                    Median = mvarLocation + Ris
                Else
                    Ris = 1 / Sqrt(2)
                    Ris = Ris * Sqrt((mvarScale - mvarLocation) * (mvarScale - mvarShape))
                    Median = mvarScale - Ris
                End If
            End Get
        End Property

        Public Overrides ReadOnly Property [Mod] As Double
            Get
                Return mvarShape
            End Get
        End Property

        ''' <summary>
        ''' Computes (a^2 + b^2 + c^2 - ab - ac - bc) / 18 with a = Location, b = Scale and c =
        ''' Shape. Example: 0, 4 and 2 give (0 + 16 + 4 - 0 - 0 - 8) / 18 = 12 / 18, about 0.667.
        ''' </summary>
        Public Overrides ReadOnly Property Variance As Double
            Get
                Dim Ris As Double
                Ris = (mvarLocation ^ 2) + mvarScale ^ 2
                Ris = Ris - mvarScale * mvarShape
                Ris = Ris + (mvarShape ^ 2)
                Ris = Ris - mvarLocation * (mvarScale + mvarShape)
                Return Ris / 18
            End Get
        End Property

        Public Overrides ReadOnly Property Skew As Double
            Get
                ' Num is the sum Variance divides by 18; the result is sqrt(2)(a + b - 2c)(2a - b
                ' - c)(a - 2b + c) / (5 Num^1.5). Example: 0, 4 and 1 give Num 13 and 70 sqrt(2),
                ' about 98.99, over 5 sqrt(2197), about 234.35, so about 0.422. A mode at the
                ' midpoint makes the first factor, and the skew, 0.
                Dim Num, Den, Ris, Root As Double
                Num = (mvarLocation ^ 2) + mvarScale ^ 2
                Num = Num - mvarScale * mvarShape
                Num = Num + (mvarShape ^ 2)
                Num = Num - mvarLocation * (mvarScale + mvarShape)
                Den = mvarLocation + mvarScale - 2 * mvarShape
                Den = Den * (2 * mvarLocation - mvarScale - mvarShape)
                Den = Den * (mvarLocation - 2 * mvarScale + mvarShape)
                Den = Den * Sqrt(2)
                Root = 5 * Sqrt(Num ^ 3)
                ' If all three parameters are equal, Num and Den are both 0 and the division
                ' yields NaN.
                Ris = Den / Root
                Return Ris
            End Get
        End Property

        Public Overrides ReadOnly Property Kurtosis As Double
            Get
                ' The excess kurtosis of the triangular distribution is -3/5 for any parameters.
                Return -0.6
            End Get
        End Property

        Public Overrides ReadOnly Property Quartile1 As Double
            Get
                Dim Check, Ris As Double
                ' Check is the cumulative probability at the mode, (c - a) / (b - a). When it is
                ' at least 0.25, the first quartile lies left of the mode at a + sqrt(0.25 (b -
                ' a)(c - a)). Example: 0, 4 and 2 give Check 0.5 and 0.5 * sqrt(8), about 1.414.
                ' Equal limits divide by zero.
                Check = (mvarShape - mvarLocation) / (mvarScale - mvarLocation)
                If Check >= 0.25 Then
                    Ris = 0.5 * Sqrt((mvarScale - mvarLocation) * (mvarShape - mvarLocation))
                    Quartile1 = mvarLocation + Ris
                Else
                    ' Below 0.25 the first quartile lies right of the mode at b - sqrt(0.75 (b -
                    ' a)(b - c)), written as 0.5 * sqrt(3 ...). Example: 0, 4 and 0.5 give Check
                    ' 0.125 and 4 - 0.5 * sqrt(42), about 0.760.
                    Ris = 0.5 * Sqrt(3 * (mvarScale - mvarLocation) * (mvarScale - mvarShape))
                    Quartile1 = mvarScale - Ris
                End If
            End Get
        End Property

        Public Overrides ReadOnly Property Quartile3 As Double
            Get
                Dim Check, Ris As Double
                ' Same Check value. At 0.75 or more, the third quartile lies left of the mode at a
                ' + sqrt(0.75 (b - a)(c - a)).
                Check = (mvarShape - mvarLocation) / (mvarScale - mvarLocation)
                If Check >= 0.75 Then
                    Ris = 0.5 * Sqrt(3 * (mvarScale - mvarLocation) * (mvarShape - mvarLocation))
                    Quartile3 = mvarLocation + Ris
                Else
                    ' Otherwise the third quartile lies right of the mode at b - sqrt(0.25 (b -
                    ' a)(b - c)). Example: 0, 4 and 2 give 4 - 0.5 * sqrt(8), about 2.586.
                    Ris = 0.5 * Sqrt((mvarScale - mvarLocation) * (mvarScale - mvarShape))
                    Quartile3 = mvarScale - Ris
                End If
            End Get
        End Property

        Public Overrides Function MinCriticalValue(Percents As Double) As Double

        End Function

        Public Overrides Function MaxCriticalValue(Percents As Double) As Double

        End Function

        Public Overrides Function PDF(X As Double) As Double
            Dim A, B, Ris As Double
            ' Left of the mode the density rises as 2(x - a) / ((b - a)(c - a)); from the mode on
            ' it falls as 2(b - x) / ((b - a)(b - c)), both giving 2 / (b - a) at the mode.
            ' Example: 0, 4 and 2 give 0.25 at X = 1 and 0.5 at X = 2. A mode equal to Location
            ' never takes the rising branch, since X >= a then implies X >= c.
            If mvarShape < mvarScale And X >= mvarLocation And X <= mvarScale Then
                If X < mvarShape Then
                    B = 2 * (X - mvarLocation)
                    A = (mvarScale - mvarLocation) * (mvarShape - mvarLocation)
                Else
                    B = 2 * (mvarScale - X)
                    A = (mvarScale - mvarLocation) * (mvarScale - mvarShape)
                End If
                PDF = B / A
            Else
                PDF = Double.NaN
            End If
        End Function

        ''' <summary>
        ''' Same formulas and guard as PDF(X), with A the lower limit, B the upper limit and C the
        ''' mode; the stored fields are not read.
        ''' </summary>
        Public Overloads Function PDF(X As Double, A As Double, B As Double, C As Double) As Double
            Dim Num, Den, Ris As Double
            If C < B And X >= A And X <= B Then
                If X < C Then
                    Num = 2 * (X - A)
                    Den = (B - A) * (C - A)
                Else
                    Num = 2 * (B - X)
                    Den = (B - A) * (B - C)
                End If
                PDF = Num / Den
            Else
                PDF = Double.NaN
            End If
        End Function

        Public Overrides Function CDF(X As Double) As Double
            Dim Num, Den, Ris As Double
            ' Below the mode the result is (x - a)^2 / ((b - a)(c - a)); from the mode on it is 1
            ' - (b - x)^2 / ((b - a)(b - c)), rewritten over (a - b)(b - c). Example: 0, 4 and 2
            ' at X = 3 give (4 × (2 - 6) + 9) / (-4 × 2) = 0.875; at X = b the result is exactly
            ' 1.
            If mvarShape < mvarScale And X >= mvarLocation And X <= mvarScale Then
                If X < mvarShape Then
                    Num = (X - mvarLocation) ^ 2
                    Den = (mvarScale - mvarLocation) * (mvarShape - mvarLocation)
                Else
                    Num = mvarLocation * (mvarScale - mvarShape)
                    Num = Num + mvarScale * (mvarShape - 2 * X)
                    Num = Num + X ^ 2
                    Den = (mvarLocation - mvarScale) * (mvarScale - mvarShape)
                End If
                CDF = Num / Den
            Else
                CDF = Double.NaN
            End If
        End Function

        ''' <summary>
        ''' Mirrors CDF(X) with A, B and C in place of Location, Scale and Shape, so it can be
        ''' evaluated without changing the instance.
        ''' </summary>
        Public Overloads Function CDF(X As Double, A As Double, B As Double, C As Double) As Double
            Dim Num, Den, Ris As Double
            If C < B And X >= A And X <= B Then
                If X < C Then
                    Num = (X - A) ^ 2
                    Den = (B - A) * (C - A)
                Else
                    Num = A * (B - C)
                    Num = Num + B * (C - 2 * X)
                    Num = Num + X ^ 2
                    Den = (A - B) * (B - C)
                End If
                CDF = Num / Den
            Else
                CDF = Double.NaN
            End If
        End Function

    End Class

End Namespace
