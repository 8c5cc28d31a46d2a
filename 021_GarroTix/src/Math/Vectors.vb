' 3D vector arithmetic and 2D geometry tests built on it. LineLeft lifts 2D points into vectors
' with Z = 0 and reads the sign of Z from DotVector, the normalized cross product. PlaneIntersect,
' LineIntersect, TriangleHit, CWTriangle and LineHit all reduce to calls of LineLeft. Small scalar
' helpers cover ordering, clamping, an angle function and unpacking a packed colour. Only
' VectorRotate is Shared; every other method needs an instance.
Namespace Math
Public Class Vectors

    ''' <summary>
    ''' Filled by Color from a packed Integer.
    ''' </summary>
    Structure RgbQuad
        Dim Blue As Integer
        Dim Green As Integer
        Dim Red As Integer
        Dim Alpha As Integer
    End Structure

    Structure Vector
        Dim X As Double
        Dim Y As Double
        Dim Z As Double
    End Structure

    Structure Line2D
        Dim A As Point2D
        Dim B As Point2D
    End Structure

    Structure Point2D
        Dim X As Double
        Dim Y As Double
    End Structure

    ''' <summary>
    ''' Replaces a zero divisor in Atn2 and Relation so that the division stays finite.
    ''' </summary>
    Const NearZero As Double = 0.000000001
    ''' <summary>
    ''' Angles are in radians. It rotates in the X/Y plane by xA, then in the X/Z plane by yA using
    ''' the new X, then in the Y/Z plane by zA. The order matters because the steps do not commute.
    ''' Example: (1,0,0) with xA = π/2 and the other angles 0 gives X1 = 0 and Y1 = -1, so the
    ''' result is about (0,-1,0).
    ''' </summary>
    Shared Function VectorRotate(ByVal InputVector As Vector, ByVal xA As Double, ByVal yA As Double, ByVal zA As Double) As Vector
        ' compute the sin and cosine of the angle
        Dim cosx As Double = System.Math.Cos(xA)
        Dim cosy As Double = System.Math.Cos(yA)
        Dim cosz As Double = System.Math.Cos(zA)
        Dim sinx As Double = System.Math.Sin(xA)
        Dim siny As Double = System.Math.Sin(yA)
        Dim sinz As Double = System.Math.Sin(zA)
        Dim NewVector As Vector
        Dim OldVectorX As Double = InputVector.X
        Dim OldVectorY As Double = InputVector.Y
        Dim OldVectorZ As Double = InputVector.Z

        'Work With X
        Dim X1 As Double = OldVectorX * cosx + OldVectorY * sinx
        Dim Y1 As Double = OldVectorY * cosx - OldVectorX * sinx

        Dim X2 As Double = X1 * cosy + OldVectorZ * siny
        Dim Z2 As Double = OldVectorZ * cosy - X1 * siny

        Dim Y3 As Double = Y1 * cosz - Z2 * sinz
        Dim Z3 As Double = Z2 * cosz + Y1 * sinz

        NewVector.X = X2
        NewVector.Y = Y3
        NewVector.Z = Z3

        Return NewVector
    End Function
    ''' <summary>
    ''' Multiplies component by component; this is neither a dot nor a cross product.
    ''' </summary>
    Function VectorMultiplication(ByVal VectorA As Vector, ByVal VectorB As Vector) As Vector
        Dim NewVector As Vector
        NewVector.X = VectorA.X * VectorB.X
        NewVector.Y = VectorA.Y * VectorB.Y
        NewVector.Z = VectorA.Z * VectorB.Z
        Return NewVector
    End Function
    Function Atn2(ByVal X As Double, ByVal Y As Double) As Double
        If Y = 0 Then Y = NearZero
        ' 1.570796 is π/2 rounded. For (1,1): (0.7854 − 1.5708)·1 = −0.7854. For (0,1): −1.5708.
        ' For (−1,0): Y becomes NearZero, the atan is about π/2, and the result is about −3.1416.
        Return (System.Math.Atan(System.Math.Abs(X) / System.Math.Abs(Y)) * System.Math.Sign(X) - 1.570796) * System.Math.Sign(Y)
    End Function
    Sub Sort(ByRef Val1 As Double, ByRef Val2 As Double)
        ' This procedure sort Val1 and Val2
        ' so that always val1<val2
        Dim T As Double
        ' Equal values are left as they are.
        If Val1 > Val2 Then
            T = Val1
            Val1 = Val2
            Val2 = T
        End If
    End Sub
    Function Length(ByVal L As Line2D) As Double
        'This function compute the Length of the Line.
        Dim D As Double
        D = System.Math.Sqrt(System.Math.Pow(L.A.X - L.B.X, 2) + System.Math.Pow(L.A.Y - L.B.Y, 2))
        Return D
    End Function
    Function Distance3D(ByVal VectorA As Vector, ByVal VectorB As Vector) As Double
        'This function compute the Distance between the two Vectors.
        Dim D As Double
        D = System.Math.Sqrt(System.Math.Pow(VectorA.X - VectorB.X, 2) + System.Math.Pow(VectorA.Y - VectorB.Y, 2) + System.Math.Pow(VectorA.Z - VectorB.Z, 2))
        Return D
    End Function
    Function VectorSubstract(ByVal VectorA As Vector, ByVal VectorB As Vector) As Vector
        Dim NewVector As Vector
        NewVector.X = VectorA.X - VectorB.X
        NewVector.Y = VectorA.Y - VectorB.Y
        NewVector.Z = VectorA.Z - VectorB.Z
        Return NewVector
    End Function
    Function VectorAdd(ByVal VectorA As Vector, ByVal VectorB As Vector) As Vector
        Dim NewVector As Vector
        NewVector.X = VectorA.X + VectorB.X
        NewVector.Y = VectorA.Y + VectorB.Y
        NewVector.Z = VectorA.Z + VectorB.Z
        Return NewVector
    End Function
    Function CrossVector(ByVal VectorA As Vector, ByVal VectorB As Vector) As Vector
        Dim NewVector As Vector
        NewVector.X = VectorA.Y * VectorB.Z - VectorA.Z * VectorB.Y
        NewVector.Y = VectorA.Z * VectorB.X - VectorA.X * VectorB.Z
        NewVector.Z = VectorA.X * VectorB.Y - VectorA.Y * VectorB.X
        Return NewVector
    End Function
    ''' <summary>
    ''' Returns the unit normal of the plane through the three points, that is, the normalized cross
    ''' product of (A − B) and (C − B). Collinear points give the zero vector.
    ''' </summary>
    Function DotVector(ByVal VectorA As Vector, ByVal VectorB As Vector, ByVal VectorC As Vector) As Vector
        Dim NewVector As Vector
        NewVector = Normalize(CrossVector(VectorSubstract(VectorA, VectorB), VectorSubstract(VectorC, VectorB)))
        Return NewVector
    End Function
    Function Normalize(ByVal InputVector As Vector) As Vector
        Dim Length As Double
        Dim NewVector As Vector
        Length = System.Math.Sqrt(System.Math.Pow(InputVector.X, 2) + System.Math.Pow(InputVector.Y, 2) + System.Math.Pow(InputVector.Z, 2))
        ' A zero-length input gives the zero vector instead of dividing by zero.
        If Length = 0 Then
            NewVector.X = 0
            NewVector.Y = 0
            NewVector.Z = 0
        Else
            NewVector.X = InputVector.X / Length
            NewVector.Y = InputVector.Y / Length
            NewVector.Z = InputVector.Z / Length
        End If
        Return NewVector
    End Function
    Function Relation(ByVal Val1 As Double, ByVal Val2 As Double) As Double
        ' Returns Val2 / Val1; Relation(0, 2) gives 2 / NearZero = 2e9.
        If Val1 = 0 Then Val1 = NearZero
        Return Val2 / Val1
    End Function
    ''' <summary>
    ''' With Z = 0, only the Z of the normal is non-zero, and it is +1, −1 or 0. For A = (0,0), B =
    ''' (1,0): P = (0,−1) gives +1 and True, P = (0,1) gives −1 and False. A point on the line gives
    ''' 0 and False.
    ''' </summary>
    Function LineLeft(ByVal InputLine2D As Line2D, ByVal InputPoint2D As Point2D) As Boolean
        Dim A, B, P As Vectors.Vector
        A.X = InputLine2D.A.X
        A.Y = InputLine2D.A.Y
        B.X = InputLine2D.B.X
        B.Y = InputLine2D.B.Y
        P.X = InputPoint2D.X
        P.Y = InputPoint2D.Y
        LineLeft = False
        Dim Value As Double = DotVector(A, B, P).Z
        If Value > 0 Then LineLeft = True
    End Function
    ''' <summary>
    ''' Points exactly on the plane line count as not left, the same as the right side.
    ''' </summary>
    Function PlaneIntersect(ByVal InputLine2D As Line2D, ByVal InputPlane As Line2D) As Boolean
        'This function test if the Line A is completly between the Plane or Not.
        'If both points A and B In Line A is Not at the same side Of the Plane then it return True.
        Dim Left1, Left2 As Boolean
        Dim P As Point2D
        PlaneIntersect = False

        'Test Point A
        P.X = InputLine2D.A.X
        P.Y = InputLine2D.A.Y
        Left1 = LineLeft(InputPlane, P)

        'Test Point B
        P.X = InputLine2D.B.X
        P.Y = InputLine2D.B.Y
        Left2 = LineLeft(InputPlane, P)
        If Left1 = Left2 Then Return False

        PlaneIntersect = True
    End Function
    ''' <summary>
    ''' The segments cross when each one's end points lie on opposite sides of the other's line;
    ''' (0,0)-(2,2) and (0,2)-(2,0) give True.
    ''' </summary>
    Function LineIntersect(ByVal InputLineA As Line2D, ByVal InputLineB As Line2D) As Boolean
        Dim Flag1 As Boolean = PlaneIntersect(InputLineA, InputLineB)
        Dim Flag2 As Boolean = PlaneIntersect(InputLineB, InputLineA)
        LineIntersect = False
        If Flag1 And Flag2 Then LineIntersect = True
    End Function
    Function TriangleHit(ByVal PointA As Point2D, _
             ByVal PointB As Point2D, _
             ByVal PointC As Point2D, _
             ByVal TestPoint As Point2D) As Boolean
        'This function determine if TestPoint is hitted by the triangle or not
        Dim Flag1, Flag2, Flag3 As Boolean
        Dim Local As Boolean
        Dim Line As Line2D
        ' Local records which side of edge A→B the vertex C is on. The point is inside when it is
        ' on that same side of all three edges, whatever the winding.
        Local = CWTriangle(PointA, PointB, PointC)

        Line.A = PointA
        Line.B = PointB
        Flag1 = LineLeft(Line, TestPoint)

        Line.A = PointB
        Line.B = PointC
        Flag2 = LineLeft(Line, TestPoint)

        Line.A = PointC
        Line.B = PointA
        Flag3 = LineLeft(Line, TestPoint)

        If Flag1 = Local And Flag2 = Local And Flag3 = Local _
        Then Return True
        Return False

    End Function
    ''' <summary>
    ''' Uses the same Z test as LineLeft, so it equals LineLeft(A→B, C). A = (0,0), B = (1,0), C =
    ''' (0,−1) gives True; collinear points give False.
    ''' </summary>
    Function CWTriangle(ByVal PointA As Point2D, _
            ByVal PointB As Point2D, _
            ByVal PointC As Point2D) As Boolean
        Dim TT As Vector
        Dim A, B, P As Vectors.Vector
        A.X = PointA.X
        A.Y = PointA.Y
        B.X = PointB.X
        B.Y = PointB.Y
        P.X = PointC.X
        P.Y = PointC.Y
        CWTriangle = False
        TT = DotVector(A, B, P)
        If TT.Z > 0 Then CWTriangle = True
    End Function
    Sub Swap(ByRef Val1 As Object, ByRef Val2 As Object)
        Dim Tmp As Object = Val2
        Val2 = Val1
        Val1 = Tmp
    End Sub
    ''' <summary>
    ''' Builds a plus-shaped cross of two segments, each 2 × Radius long, centred on P, and reports
    ''' a hit when either arm crosses L. With P = (5,5) and Radius 3, the arms are (8,5)-(2,5) and
    ''' (5,2)-(5,8).
    ''' </summary>
    Function LineHit(ByVal L As Line2D, _
             ByVal P As Point2D, _
             Optional ByVal Radius As Double = 3) As Boolean
        'This function Spider the Bounding Box of a Point P
        'with Radius r. The spider is checked if it Hit the
        'Line L.
        Dim t As Line2D
        Dim Flag1, Flag2 As Boolean
        'horizontal Line Section
        t.A.X = P.X + Radius
        t.A.Y = P.Y
        t.B.X = P.X - Radius
        t.B.Y = P.Y

        Flag1 = LineIntersect(t, L)

        ' Vertical Line Section
        t.A.X = P.X
        t.A.Y = P.Y - Radius
        t.B.X = P.X
        t.B.Y = P.Y + Radius

        Flag2 = LineIntersect(L, t)

        'if either True, then lineHit is True
        If Flag1 Or Flag2 Then Return True

        Return False
    End Function

    Sub Clamp(ByRef Value As Double, ByVal Min As Double, ByVal Max As Double)
        'This procuedures clamp the Value to be between Min and Max
        Sort(Min, Max)
        If (Value < Min) Then Value = Min
        If (Value > Max) Then Value = Max
    End Sub

    ''' <summary>
    ''' Both ends are inclusive, and Min and Max may be passed in either order.
    ''' </summary>
    Function Between(ByVal Value As Double, ByVal Min As Double, ByVal Max As Double) As Boolean
        'This function check if Value is between Min and Max
        Sort(Min, Max)
        If (Value < Min) Then Return False
        If (Value > Max) Then Return False
        Return True
    End Function
    Function LineAngle(ByVal L As Line2D) As Double
        'This function return the angle of L
        Return Atn2(L.B.X - L.A.X, L.B.Y - L.A.Y)
    End Function

    ''' <summary>
    ''' Var is ByVal, so only the return value changes, not the caller's variable; Decrement works
    ''' the same way.
    ''' </summary>
    Function Increment(ByVal Var As Double) As Double
        Var += 1
        Return Var
    End Function

    Function Decrement(ByVal Var As Double) As Double
        Var -= 1
        Return Var
    End Function
    Function Color(ByVal Value As Integer) As RgbQuad
        Dim quad As RgbQuad
        quad.Red = Value And &HFF 'Bit AND Operator
        ' >> binds tighter than And, so each line shifts first and then masks. For &H336699:
        ' Red=&H99, Green=&H66, Blue=&H33, Alpha=0.
        quad.Green = Value >> 8 And &HFF
        quad.Blue = Value >> 16 And &HFF
        ' The shift copies the sign bit for negative values, but the &HFF mask keeps only the top
        ' byte, so &HFF000000 still gives Alpha = &HFF.
        quad.Alpha = Value >> 24 And &HFF
        Return quad
    End Function

End Class
End Namespace
