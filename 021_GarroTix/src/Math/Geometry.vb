' Shared geometry helpers on plain Double coordinates: angle unit conversion, rotation about the
' origin, distances, point-versus-segment and point-versus-polygon classification, segment
' intersection, the angle at a shared vertex, midpoints and a few area and volume formulas. No
' state is kept between calls, and each method works on its arguments; PointInsidePolygon also
' writes a closing vertex into the caller's arrays. IsLineAngle and LineAngleCoordinates work as a
' pair. The first reports which endpoints two Line2D values share, and the second uses that code
' to order the three distinct points with the shared point in the middle, the order in which
' LineAngle takes its arguments. PointOnLine and PointInsidePolygon report their results through
' LineTestEnum and PolygonTestEnum.
Namespace Math
    ''' <summary>
    ''' Every member is Shared, so callers reach them as Geometry.Name without an instance.
    ''' </summary>
    Public Class Geometry
#Region "Structures"

        ''' <summary>
        ''' A value type, so a point passed in or returned is a copy and a method cannot change the
        ''' caller's variable through it.
        ''' </summary>
        Public Structure Coordinate2D
            Public X As Double
            Public Y As Double
        End Structure

        Public Structure Coordinate3D
            Public X As Double
            Public Y As Double
            Public Z As Double
        End Structure

        ''' <summary>
        ''' A segment given by its endpoints (X1,Y1) and (X2,Y2); IsLineAngle compares these
        ''' endpoints by exact equality. Line2DIntersect takes Vectors.Line2D, a different type, not
        ''' this one.
        ''' </summary>
        Public Structure Line2D
            Public X1 As Double
            Public Y1 As Double
            Public X2 As Double
            Public Y2 As Double
        End Structure

        Public Structure Line3D
            Public X1 As Double
            Public Y1 As Double
            Public Z1 As Double
            Public X2 As Double
            Public Y2 As Double
            Public Z2 As Double
        End Structure
#End Region

#Region "Enumerators"
        ''' <summary>
        ''' Result of PointOnLine: left ray means past the first endpoint, right ray means past the
        ''' second, and inside means between them, endpoints included.
        ''' </summary>
        Public Enum LineTestEnum
            PointNotOnLine
            PointOnLeftRay
            PointInside
            PointOnRightRay
        End Enum

        ''' <summary>
        ''' Result of PointInsidePolygon, which writes it to its ByRef Status argument.
        ''' </summary>
        Public Enum PolygonTestEnum
            InsufficientVertices
            PointOutsidePolygon
            PointOnPolygonVertex
            PointOnPolygonEdge
            PointInsidePolygon
        End Enum
#End Region

        ''' <summary>
        ''' Multiplies by pi/180, so 180 becomes about 3.14159 and 90 about 1.5708.
        ''' </summary>
        Public Shared Function DegreesToRadians(ByVal Degrees As Double) As Double
            Return 0.017453292519943295 * Degrees
        End Function

        ''' <summary>
        ''' Scales by Statistics.Standard.MATH_CONSTANT_RADIAN from another class. The parameter is
        ''' ByRef, but the body only reads it, so the caller's variable keeps its value.
        ''' </summary>
        Public Shared Function RadiansToDegrees(ByRef Radians As Double) As Double
            Return Radians * Statistics.Standard.MATH_CONSTANT_RADIAN
        End Function

        ''' <summary>
        ''' Rotates counterclockwise about the origin, in axes where Y points up, using the standard
        ''' rotation matrix; only whole degrees are accepted. Zero returns the input unchanged with
        ''' no trigonometry. Example: (1,0) rotated by 90 gives X = cos 90, about 6e-17 rather than
        ''' exactly 0, and Y = 1.
        ''' </summary>
        Public Shared Function RotatePoint2D(ByVal Point2D As Coordinate2D, ByVal Degrees As Integer) As Coordinate2D
            Dim lvSin As Double, lvCos As Double, lvPointRotated As Coordinate2D
            If Degrees = 0 Then
                lvPointRotated = Point2D
                Return lvPointRotated
            Else
                ' A negative Degrees flips the sign of the sine, which gives a clockwise rotation.
                lvSin = System.Math.Sin(DegreesToRadians(CDbl(Degrees)))
                lvCos = System.Math.Cos(DegreesToRadians(CDbl(Degrees)))

                Dim lvValueX As Double = lvCos * Point2D.X - lvSin * Point2D.Y
                Dim lvValueY As Double = lvSin * Point2D.X + lvCos * Point2D.Y
                lvPointRotated.X = lvValueX
                lvPointRotated.Y = lvValueY

                Return lvPointRotated
            End If
        End Function

        ''' <summary>
        ''' Euclidean distance, the square root of the summed squared differences; (0,0) and (3,4)
        ''' give 5. The other three overloads apply the same formula to 3D structs and to loose
        ''' Double arguments.
        ''' </summary>
        Public Shared Function PointDistance(ByVal Point1 As Coordinate2D, ByVal Point2 As Coordinate2D) As Double
            Return System.Math.Sqrt(System.Math.Pow(System.Math.Abs(Point1.X - Point2.X), 2) + System.Math.Pow(System.Math.Abs(Point1.Y - Point2.Y), 2))
        End Function

        Public Shared Function PointDistance(ByVal Point1 As Coordinate3D, ByVal Point2 As Coordinate3D) As Double
            Return System.Math.Sqrt(System.Math.Pow(System.Math.Abs(Point1.X - Point2.X), 2) + System.Math.Pow(System.Math.Abs(Point1.Y - Point2.Y), 2) + System.Math.Pow(System.Math.Abs(Point1.Z - Point2.Z), 2))
        End Function

        Public Shared Function PointDistance(ByVal X1 As Double, ByVal Y1 As Double, ByVal X2 As Double, ByVal Y2 As Double) As Double
            Return System.Math.Sqrt(System.Math.Pow(System.Math.Abs(X1 - X2), 2) + System.Math.Pow(System.Math.Abs(Y1 - Y2), 2))
        End Function

        Public Shared Function PointDistance(ByVal X1 As Double, ByVal Y1 As Double, ByVal Z1 As Double, ByVal X2 As Double, ByVal Y2 As Double, ByVal Z2 As Double) As Double
            Return System.Math.Sqrt(System.Math.Pow(System.Math.Abs(X1 - X2), 2) + System.Math.Pow(System.Math.Abs(Y1 - Y2), 2) + System.Math.Pow(System.Math.Abs(Z1 - Z2), 2))
        End Function

        ''' <summary>
        ''' Classifies a test point against the segment Point1–Point2. It first checks whether the
        ''' point is near the infinite line through the two ends, then finds where along that line
        ''' it falls.
        ''' </summary>
        Public Shared Function PointOnLine(ByVal Point1 As Coordinate2D, ByVal Point2 As Coordinate2D, ByVal PointToTest As Coordinate2D) As LineTestEnum
            Dim lvTest As Boolean
            ' The cross product of (Point2 − Point1) and (PointToTest − Point1) equals the point's
            ' distance from the line times the segment length. Comparing it with the larger of
            ' |dx| and |dy| gives a tolerance of roughly one unit of distance. With Point1 (0,0)
            ' and Point2 (10,0), test (5,0.5) gives 5 < 10 and passes, while (5,1) gives 10 ≥ 10
            ' and returns PointNotOnLine. If Point1 equals Point2, both sides are 0, so every
            ' point returns PointNotOnLine.
            lvTest = (System.Math.Abs((Point2.Y - Point1.Y) * (PointToTest.X - Point1.X) - (PointToTest.Y - Point1.Y) * (Point2.X - Point1.X)) >= (System.Math.Max(System.Math.Abs(Point2.X - Point1.X), System.Math.Abs(Point2.Y - Point1.Y))))
            If lvTest Then
                Return LineTestEnum.PointNotOnLine
            End If

            ' The two left-ray checks cover both directions of the segment. Here the segment runs
            ' from Point1 toward smaller X or Y and the test point lies past Point1 the other way;
            ' the next check is the mirror case. Comparisons are strict, so a coordinate equal to
            ' an endpoint falls through to PointInside. Example: Point1 (0,0), Point2 (10,0) and
            ' test (-3,0) are caught by the second check.
            lvTest = ((Point2.X < Point1.X And Point1.X < PointToTest.X) Or (Point2.Y < Point1.Y And Point1.Y < PointToTest.Y))
            If lvTest Then
                Return LineTestEnum.PointOnLeftRay
            End If

            lvTest = ((PointToTest.X < Point1.X And Point1.X < Point2.X) Or (PointToTest.Y < Point1.Y And Point1.Y < Point2.Y))
            If lvTest Then
                Return LineTestEnum.PointOnLeftRay
            End If

            ' Mirror of the left-ray checks for the far end: the test point lies past Point2, away
            ' from Point1, along X or Y. Point1 (0,0), Point2 (10,0) and test (14,0) return
            ' PointOnRightRay.
            lvTest = ((Point1.X < Point2.X And Point2.X < PointToTest.X) Or (Point1.Y < Point2.Y And Point2.Y < PointToTest.Y))
            If lvTest Then
                Return LineTestEnum.PointOnRightRay
            End If

            lvTest = ((PointToTest.X < Point2.X And Point2.X < Point1.X) Or (PointToTest.Y < Point2.Y And Point2.Y < Point1.Y))
            If lvTest Then
                Return LineTestEnum.PointOnRightRay
            End If

            Return LineTestEnum.PointInside
        End Function

        ''' <summary>
        ''' Same classification as the Coordinate2D overload. (X1,Y1) and (X2,Y2) are the segment
        ''' ends and (X3,Y3) is the point tested.
        ''' </summary>
        Public Shared Function PointOnLine(ByVal X1 As Double, ByVal Y1 As Double, ByVal X2 As Double, ByVal Y2 As Double, ByVal X3 As Double, ByVal Y3 As Double) As LineTestEnum
            Dim lvTest As Boolean
            lvTest = (System.Math.Abs((Y2 - Y1) * (X3 - X1) - (Y3 - Y1) * (X2 - X1)) >= (System.Math.Max(System.Math.Abs(X2 - X1), System.Math.Abs(Y2 - Y1))))
            If lvTest Then
                Return LineTestEnum.PointNotOnLine
            End If

            lvTest = ((X2 < X1 And X1 < X3) Or (Y2 < Y1 And Y1 < Y3))
            If lvTest Then
                Return LineTestEnum.PointOnLeftRay
            End If

            lvTest = ((X3 < X1 And X1 < X2) Or (Y3 < Y1 And Y1 < Y2))
            If lvTest Then
                Return LineTestEnum.PointOnLeftRay
            End If

            lvTest = ((X1 < X2 And X2 < X3) Or (Y1 < Y2 And Y2 < Y3))
            If lvTest Then
                Return LineTestEnum.PointOnRightRay
            End If

            lvTest = ((X3 < X2 And X2 < X1) Or (Y3 < Y2 And Y2 < Y1))
            If lvTest Then
                Return LineTestEnum.PointOnRightRay
            End If

            Return LineTestEnum.PointInside
        End Function

        ''' <summary>
        ''' Winding-angle test: sums the signed angle each edge sweeps as seen from the test point;
        ''' a total near 0 means outside and near ±2π means inside. The arrays need at least
        ''' PolygonVertices + 1 elements, because the extra slot receives a copy of vertex 0. Arrays
        ''' are references, so the caller sees that write. Fewer than 3 vertices returns
        ''' InsufficientVertices before the arrays are read.
        ''' </summary>
        Public Shared Sub PointInsidePolygon(ByVal PolygonPointsX() As Double, ByVal PolygonPointsY() As Double, ByVal PolygonVertices As Integer, ByVal PointToTest As Coordinate2D, ByRef Status As PolygonTestEnum)
            Dim lvCount As Integer
            Dim lvAngleDiff As Double
            Dim lvPolygonAngle As Double
            Dim lvTempX As Double
            Dim lvTempY As Double
            ' Four times atan(1) is π.
            Dim lvRadians180 As Double = 4 * System.Math.Atan(1.0)
            Dim lvBetaAngle As Double

            If PolygonVertices < 3 Then
                Status = PolygonTestEnum.InsufficientVertices
                Exit Sub
            End If

            ' An exact match with a vertex's coordinate pair ends the test as PointOnPolygonVertex
            ' before any angle work; near misses are not caught here.
            For lvCount = 0 To PolygonVertices
                If PointToTest.X = PolygonPointsX(lvCount) And PointToTest.Y = PolygonPointsY(lvCount) Then
                    Status = PolygonTestEnum.PointOnPolygonVertex
                    Exit Sub
                End If
            Next lvCount

            ' Closing the ring lets the loop below read vertex lvCount + 1 for every edge,
            ' including the last edge back to vertex 0.
            PolygonPointsX(PolygonVertices) = PolygonPointsX(0)
            PolygonPointsY(PolygonVertices) = PolygonPointsY(0)
            lvPolygonAngle = 0

            For lvCount = 0 To PolygonVertices - 1
                ' lvBetaAngle is the direction from the test point to the current vertex. Rotating
                ' the next vertex by −lvBetaAngle puts the current vertex on the positive X axis,
                ' so Atan2 of the rotated next vertex is the signed angle between them, in (−π,
                ' π].
                lvBetaAngle = System.Math.Atan2((PolygonPointsY(lvCount) - PointToTest.Y), (PolygonPointsX(lvCount) - PointToTest.X))

                lvTempX = ((PolygonPointsX(lvCount + 1) - PointToTest.X) * System.Math.Cos(lvBetaAngle)) + ((PolygonPointsY(lvCount + 1) - PointToTest.Y) * System.Math.Sin(lvBetaAngle))
                lvTempY = ((PolygonPointsY(lvCount + 1) - PointToTest.Y) * System.Math.Cos(lvBetaAngle)) - ((PolygonPointsX(lvCount + 1) - PointToTest.X) * System.Math.Sin(lvBetaAngle))

                lvAngleDiff = System.Math.Atan2(lvTempY, lvTempX)

                ' An angle of exactly π means the two vertices lie in opposite directions from the
                ' test point, which puts the point on the edge between them. Example: test (1,0)
                ' with an edge from (2,0) to (0,0) gives lvBetaAngle 0 and a rotated next vertex
                ' of (−1,0), and Atan2 returns π.
                If lvAngleDiff = lvRadians180 Then
                    Status = PolygonTestEnum.PointOnPolygonEdge
                    Exit Sub
                Else
                    lvPolygonAngle = (lvPolygonAngle + lvAngleDiff)
                End If
            Next lvCount

            ' For the square (0,0),(2,0),(2,2),(0,2), test (1,1) adds four steps of +π/2 for 2π
            ' and is inside. Test (3,1) sees the angles cancel to about 0 and is outside. The
            ' 0.0001 band absorbs rounding in the sum.
            If System.Math.Abs(lvPolygonAngle) < 0.0001 Then
                Status = PolygonTestEnum.PointOutsidePolygon
            ElseIf System.Math.Abs(lvPolygonAngle) > lvRadians180 Then
                Status = PolygonTestEnum.PointInsidePolygon
            End If
        End Sub

        ''' <summary>
        ''' Same winding test as the Coordinate2D overload, with the test point given as X1, Y1. It
        ''' also writes vertex 0 into index PolygonVertices of both arrays.
        ''' </summary>
        Public Shared Sub PointInsidePolygon(ByVal PolygonPointsX() As Double, ByVal PolygonPointsY() As Double, ByVal PolygonVertices As Integer, ByVal X1 As Double, ByVal Y1 As Double, ByRef Status As PolygonTestEnum)
            Dim lvCount As Integer
            Dim lvAngleDiff As Double
            Dim lvPolygonAngle As Double
            Dim lvTempX As Double
            Dim lvTempY As Double
            Dim lvRadians180 As Double = 4 * System.Math.Atan(1.0)
            Dim lvBetaAngle As Double

            If PolygonVertices < 3 Then
                Status = PolygonTestEnum.InsufficientVertices
                Exit Sub
            End If

            For lvCount = 0 To PolygonVertices
                If X1 = PolygonPointsX(lvCount) And Y1 = PolygonPointsY(lvCount) Then
                    Status = PolygonTestEnum.PointOnPolygonVertex
                    Exit Sub
                End If
            Next lvCount

            PolygonPointsX(PolygonVertices) = PolygonPointsX(0)
            PolygonPointsY(PolygonVertices) = PolygonPointsY(0)
            lvPolygonAngle = 0

            For lvCount = 0 To PolygonVertices - 1
                lvBetaAngle = System.Math.Atan2((PolygonPointsY(lvCount) - Y1), (PolygonPointsX(lvCount) - X1))

                lvTempX = ((PolygonPointsX(lvCount + 1) - X1) * System.Math.Cos(lvBetaAngle)) + ((PolygonPointsY(lvCount + 1) - Y1) * System.Math.Sin(lvBetaAngle))
                lvTempY = ((PolygonPointsY(lvCount + 1) - Y1) * System.Math.Cos(lvBetaAngle)) - ((PolygonPointsX(lvCount + 1) - X1) * System.Math.Sin(lvBetaAngle))

                lvAngleDiff = System.Math.Atan2(lvTempY, lvTempX)

                If lvAngleDiff = lvRadians180 Then
                    Status = PolygonTestEnum.PointOnPolygonEdge
                    Exit Sub
                End If

                lvPolygonAngle = (lvPolygonAngle + lvAngleDiff)
            Next lvCount

            If System.Math.Abs(lvPolygonAngle) < 0.0001 Then
                Status = PolygonTestEnum.PointOutsidePolygon
            ElseIf System.Math.Abs(lvPolygonAngle) > lvRadians180 Then
                Status = PolygonTestEnum.PointInsidePolygon
            End If
        End Sub

        ''' <summary>
        ''' Parametric intersection of two Vectors.Line2D segments, each running from point A to
        ''' point B. lvLineA is the fraction along LineA and lvLineB the fraction along LineB where
        ''' the infinite lines cross.
        ''' </summary>
        Public Shared Sub Line2DIntersect(ByVal LineA As Vectors.Line2D, ByVal LineB As Vectors.Line2D, ByRef intersected As Boolean, ByRef intersectX As Double, ByRef intersectY As Double)
            ' Cross product of the two direction vectors; zero means the segments are parallel or
            ' collinear. In that case both fractions keep their initial 0, fail the range test,
            ' and intersected becomes False.
            Dim lvDenominator As Double = (LineB.B.Y - LineB.A.Y) * (LineA.B.X - LineA.A.X) - (LineB.B.X - LineB.A.X) * (LineA.B.Y - LineA.A.Y)
            Dim lvLineA As Double, lvLineB As Double

            If lvDenominator <> 0 Then
                lvLineA = ((LineB.B.X - LineB.A.X) * (LineA.A.Y - LineB.A.Y) - (LineB.B.Y - LineB.A.Y) * (LineA.A.X - LineB.A.X)) / lvDenominator
                lvLineB = ((LineA.B.X - LineA.A.X) * (LineA.A.Y - LineB.A.Y) - (LineA.B.Y - LineA.A.Y) * (LineA.A.X - LineB.A.X)) / lvDenominator
            End If

            ' Both fractions must lie strictly between 0 and 1, so touching at an endpoint does
            ' not count. Example: LineA (0,0)-(2,2) and LineB (0,2)-(2,0) give denominator −8 and
            ' numerators −4, so both fractions are 0.5 and the result is (1,1). When intersected
            ' is False, intersectX and intersectY keep whatever the caller passed.
            If (lvLineA > 0 And lvLineA < 1) And (lvLineB > 0 And lvLineB < 1) Then
                intersectX = (LineA.A.X + lvLineA * (LineA.B.X - LineA.A.X))
                intersectY = (LineA.A.Y + lvLineA * (LineA.B.Y - LineA.A.Y))
                intersected = True
            Else
                intersected = False
            End If
        End Sub

        ''' <summary>
        ''' Angle in degrees at the vertex (XMiddle, YMiddle) between the rays toward (X1,Y1) and
        ''' (X2,Y2). Axis-aligned layouts are settled first with fixed answers of 0, 180 or 90.
        ''' Other layouts take each ray's slope angle with Atan and combine the two according to
        ''' which sides of the vertex the points lie on.
        ''' </summary>
        Public Shared Function LineAngle(ByVal X1 As Long, ByVal Y1 As Long, ByVal XMiddle As Long, ByVal YMiddle As Long, ByVal X2 As Long, ByVal Y2 As Long) As Double
            Dim lvLineAngle As Double, lvAngleA As Double, lvAngleB As Double, lvAngleC As Double

            ' When both points are on the vertical line through the vertex and on the same side of
            ' it, or level with it, the rays point the same way and the angle is 0. The next three
            ' branches repeat this for the other vertical side and for the horizontal line.
            If (X1 - XMiddle = 0 And X2 - XMiddle = 0) And (Y2 - YMiddle >= 0 And Y1 - YMiddle >= 0) Then
                lvLineAngle = 0
            ElseIf (X1 - XMiddle = 0 And X2 - XMiddle = 0) And (Y2 - YMiddle <= 0 And Y1 - YMiddle <= 0) Then
                lvLineAngle = 0
            ElseIf (Y1 - YMiddle = 0 And Y2 - YMiddle = 0) And (X2 - XMiddle >= 0 And X1 - XMiddle >= 0) Then
                lvLineAngle = 0
            ElseIf (Y1 - YMiddle = 0 And Y2 - YMiddle = 0) And (X2 - XMiddle <= 0 And X1 - XMiddle <= 0) Then
                lvLineAngle = 0
            ElseIf (XMiddle - X1 = 0 And XMiddle - X2 = 0) Or (YMiddle - Y1 = 0 And YMiddle - Y2 = 0) Then
                lvLineAngle = 180
            ElseIf ((XMiddle - X1 = 0 And YMiddle - Y2 = 0) Or (XMiddle - X2 = 0 And YMiddle - Y1 = 0)) Then
                lvLineAngle = 90
            Else
                ' When X1 equals XMiddle, the slope in the Else branch would divide by zero.
                ' lvAngleA instead takes a fixed ±90, chosen from where the two points lie.
                If (XMiddle - X1 = 0 And XMiddle - X2 > 0 And YMiddle - Y2 > 0 And Y1 - YMiddle < 0) Then
                    lvAngleA = 90 'En vez de 180 ponemos 90.
                ElseIf (XMiddle - X1 = 0 And XMiddle - X2 > 0 And YMiddle - Y2 > 0 And Y1 - YMiddle > 0) Then
                    lvAngleA = -90
                ElseIf (XMiddle - X1 = 0 And XMiddle - X2 < 0) Then
                    lvAngleA = -90 'En vez de 0 ponemos -90.
                ElseIf (XMiddle - X1 = 0 And XMiddle - X2 > 0 And YMiddle - Y2 < 0 And Y1 - YMiddle < 0) Then
                    lvAngleA = 90 'En vez de 0 ponemos 90.
                ElseIf (XMiddle - X1 = 0 And XMiddle - X2 > 0 And YMiddle - Y2 < 0 And Y1 - YMiddle > 0) Then
                    lvAngleA = -90 'En vez de -180 ponemos -90.
                Else
                    ' 57.29577951308232 is 180/π, which turns the Atan result into degrees in
                    ' (−90, 90).
                    lvAngleA = System.Math.Atan(CDbl(Y1 - YMiddle) / CDbl(X1 - XMiddle)) * 57.29577951308232
                End If

                ' Same guard for the second ray when X2 equals XMiddle.
                If (XMiddle - X2 = 0 And XMiddle - X1 > 0 And YMiddle - Y1 > 0 And Y1 - YMiddle < 0) Then
                    lvAngleB = -90 'En vez de -180 ponemos -90.
                ElseIf (XMiddle - X2 = 0 And XMiddle - X1 > 0 And YMiddle - Y1 > 0 And Y1 - YMiddle > 0) Then
                    lvAngleB = -90 'En vez de 180 ponemos -90.
                ElseIf (XMiddle - X2 = 0 And XMiddle - X1 < 0) Then
                    lvAngleB = -90 'En vez de 0 ponemos -90.
                ElseIf (XMiddle - X2 = 0 And XMiddle - X1 > 0 And YMiddle - Y1 < 0 And Y1 - YMiddle < 0) Then
                    lvAngleB = 90 'En vez de 0 ponemos 90.
                ElseIf (XMiddle - X2 = 0 And XMiddle - X1 > 0 And YMiddle - Y1 < 0 And Y1 - YMiddle > 0) Then
                    lvAngleB = -90 'En vez de 180 ponemos -90.
                Else
                    ' The operands here run from the point to the vertex. Numerator and
                    ' denominator both change sign, so the slope equals (Y2 − YMiddle)/(X2 −
                    ' XMiddle).
                    lvAngleB = System.Math.Atan(CDbl(YMiddle - Y2) / CDbl(XMiddle - X2)) * 57.29577951308232
                End If

                ' Vertex (0,0), P1 (−1,1) and P2 (−1,−1) give lvAngleA −45 and lvAngleB 45, so the
                ' result is |−45 − 45| = 90.
                If X1 - XMiddle <= 0 And X2 - XMiddle < 0 Then
                    lvLineAngle = System.Math.Abs(lvAngleA - lvAngleB)
                ElseIf X1 - XMiddle <= 0 And X2 - XMiddle = 0 And YMiddle - Y2 > 0 Then
                    lvLineAngle = System.Math.Abs(lvAngleA + lvAngleB)
                ElseIf X1 - XMiddle <= 0 And X2 - XMiddle = 0 And YMiddle - Y2 < 0 Then
                    lvLineAngle = System.Math.Abs(lvAngleA - lvAngleB)
                Else
                    ' Both points are right of or level with the vertex. On opposite vertical
                    ' sides the slope angles have opposite signs and their magnitudes add; when
                    ' both points are below, the signed difference is the angle.
                    If (X1 - XMiddle >= 0 And X2 - XMiddle >= 0) Then
                        If (Y1 - YMiddle >= 0 And Y2 - YMiddle <= 0) Or (Y2 - YMiddle >= 0 And Y1 - YMiddle <= 0) Then
                            lvLineAngle = System.Math.Abs(lvAngleA) + System.Math.Abs(lvAngleB)
                            Return lvLineAngle
                        ElseIf (Y1 - YMiddle < 0 And Y2 - YMiddle < 0) Then
                            lvLineAngle = System.Math.Abs(lvAngleA - lvAngleB)
                            Return lvLineAngle
                        End If
                    End If

                    ' The points are on opposite horizontal sides but both above or both below the
                    ' vertex, so a 180 correction covers the ray measured on the left half. Vertex
                    ' (0,0), P1 (1,1) and P2 (−1,1) give 45 and −45, and 180 − 45 + (−45) = 90.
                    If (X1 - XMiddle <= 0 And X2 - XMiddle >= 0) Or (X1 - XMiddle >= 0 And X2 - XMiddle <= 0) Then
                        If Y1 - YMiddle <= 0 And Y2 - YMiddle < 0 Then
                            If X1 - XMiddle <= 0 Then
                                lvLineAngle = System.Math.Abs(180 - lvAngleA + lvAngleB)
                                Return lvLineAngle
                            ElseIf X1 - XMiddle > 0 Then
                                lvLineAngle = System.Math.Abs(180 + lvAngleA - lvAngleB)
                                Return lvLineAngle
                            End If
                        ElseIf Y1 - YMiddle > 0 And Y2 - YMiddle > 0 Then
                            If X1 - XMiddle <= 0 Then
                                lvLineAngle = System.Math.Abs(180 + lvAngleA - lvAngleB)
                                Return lvLineAngle
                            ElseIf X1 - XMiddle > 0 Then
                                lvLineAngle = System.Math.Abs(180 - lvAngleA + lvAngleB)
                                Return lvLineAngle
                            End If
                        End If
                    End If

                    ' Here the points are on opposite sides both horizontally and vertically. The
                    ' raw value can exceed 180, so it is folded to the smaller angle as 360 −
                    ' lvAngleC. Vertex (0,0), P1 (−1,1) and P2 (1,−1) give −45 and −45, so
                    ' lvAngleC is 180, a straight line.
                    If X1 - XMiddle < 0 And X2 - XMiddle > 0 Then
                        lvAngleC = System.Math.Abs(180 - lvAngleA + lvAngleB)
                        If lvAngleC > 180 Then
                            lvLineAngle = 360 - lvAngleC
                        Else
                            lvLineAngle = lvAngleC
                        End If
                    ElseIf X1 - XMiddle > 0 And X2 - XMiddle < 0 Then
                        lvAngleC = System.Math.Abs(180 - lvAngleA + lvAngleB)
                        If lvAngleC > 180 Then
                            lvLineAngle = 360 - lvAngleC
                        Else
                            lvLineAngle = lvAngleC
                        End If
                    ElseIf XMiddle - X1 < 0 And XMiddle - X2 < 0 And YMiddle - Y1 < 0 And YMiddle - Y2 < 0 Then
                        lvLineAngle = System.Math.Abs(lvAngleA - lvAngleB)
                    End If
                End If
            End If
            Return lvLineAngle
        End Function

        ''' <summary>
        ''' Turns two Line2D values that share an endpoint into three points for LineAngle. (X2,Y2)
        ''' gets the shared endpoint, (X1,Y1) the other end of Line1 and (X3,Y3) the other end of
        ''' Line2. When IsLineAngle reports 0, it returns False and leaves the ByRef outputs
        ''' unchanged.
        ''' </summary>
        Public Shared Function LineAngleCoordinates(ByVal Line1 As Line2D, ByVal Line2 As Line2D, ByRef X1 As Double, ByRef Y1 As Double, ByRef X2 As Double, ByRef Y2 As Double, ByRef X3 As Double, ByRef Y3 As Double) As Boolean
            Select Case (IsLineAngle(Line1, Line2))
                Case 0
                    Return False
                ' Both lines start at the same point, so Line1's start is the vertex and each
                ' line's end is an outer point.
                Case 1 '(11)
                    X1 = Line1.X2
                    Y1 = Line1.Y2
                    X2 = Line1.X1
                    Y2 = Line1.Y1
                    X3 = Line2.X2
                    Y3 = Line2.Y2
                Case 2 '(22)
                    X1 = Line1.X1
                    Y1 = Line1.Y1
                    X2 = Line1.X2
                    Y2 = Line1.Y2
                    X3 = Line2.X1
                    Y3 = Line2.Y1
                ' Line1's start equals Line2's end, so Line2's start is the outer point.
                Case 12 '(12)
                    X1 = Line1.X2
                    Y1 = Line1.Y2
                    X2 = Line1.X1
                    Y2 = Line1.Y1
                    X3 = Line2.X1
                    Y3 = Line2.Y1
                Case 21 '(21)
                    X1 = Line1.X1
                    Y1 = Line1.Y1
                    X2 = Line1.X2
                    Y2 = Line1.Y2
                    X3 = Line2.X2
                    Y3 = Line2.Y2
            End Select

            Return True
        End Function

        ''' <summary>
        ''' Dividing by 1.11111111111111 scales by about 0.9, so 100 becomes about 90; zero is
        ''' returned directly.
        ''' </summary>
        Public Shared Function TopographicToCartesian(ByVal Angle As Double) As Double
            If Angle <> 0 Then
                Return Angle / 1.11111111111111
            Else
                Return 0
            End If
        End Function

        ''' <summary>
        ''' Midpoint computed as the larger coordinate minus half the difference, which equals the
        ''' average. Example: (2,4) and (6,4) take the equal-Y branch, giving X = 6 − 4 × 0.5 = 4
        ''' and Y = 4. The first two branches give the same result as the general one and only skip
        ''' the axis that does not change.
        ''' </summary>
        Public Shared Function LineMiddlePoint(ByVal Point1 As Coordinate2D, ByVal Point2 As Coordinate2D) As Coordinate2D
            Dim lvX1 As Double, lvY1 As Double, lvX2 As Double, lvY2 As Double, lvMiddleX As Double, lvMiddleY As Double, lvPoint As Coordinate2D

            If Point1.X = Point2.X Then
                lvMiddleY = System.Math.Max(Point1.Y, Point2.Y) - System.Math.Abs(Point1.Y - Point2.Y) * 0.5
                lvPoint.X = Point2.X
                lvPoint.Y = lvMiddleY
            ElseIf Point1.Y = Point2.Y Then
                lvMiddleX = System.Math.Max(Point1.X, Point2.X) - System.Math.Abs(Point1.X - Point2.X) * 0.5
                lvPoint.X = lvMiddleX
                lvPoint.Y = Point2.Y
            Else
                lvX1 = System.Math.Min(Point1.X, Point2.X)
                lvY1 = System.Math.Min(Point1.Y, Point2.Y)
                lvX2 = System.Math.Max(Point1.X, Point2.X)
                lvY2 = System.Math.Max(Point1.Y, Point2.Y)
                lvPoint.X = lvX2 - (lvX2 - lvX1) * 0.5
                lvPoint.Y = lvY2 - (lvY2 - lvY1) * 0.5
            End If
            Return lvPoint
        End Function

        ''' <summary>
        ''' Reports which endpoints coincide, by exact comparison: 1 when both starts match, 12 for
        ''' Line1 start equal to Line2 end, 21 for Line1 end equal to Line2 start, and 2 when both
        ''' ends match. Checks run in that order, so the first match wins. False converts to the
        ''' Integer 0 when nothing matches.
        ''' </summary>
        Public Shared Function IsLineAngle(ByVal Line1 As Line2D, ByVal Line2 As Line2D) As Integer
            Dim lvMatch As Boolean

            ' And binds tighter than Or, so this means Line1 has zero length or Line2 has zero
            ' length; either case returns 0.
            lvMatch = (Line1.X1 = Line1.X2) And (Line1.Y1 = Line1.Y2) Or (Line2.X1 = Line2.X2) And (Line2.Y1 = Line2.Y2)
            If lvMatch Then
                Return False
            End If

            lvMatch = (Line1.X1 = Line2.X1)
            If lvMatch Then
                lvMatch = (Line1.Y1 = Line2.Y1)
                If lvMatch Then
                    Return 1
                End If
            End If

            lvMatch = (Line1.X1 = Line2.X2)
            If lvMatch Then
                lvMatch = (Line1.Y1 = Line2.Y2)
                If lvMatch Then
                    Return 12
                End If
            End If

            lvMatch = (Line1.X2 = Line2.X1)
            If lvMatch Then
                lvMatch = (Line1.Y2 = Line2.Y1)
                If lvMatch Then
                    Return 21
                End If
            End If

            lvMatch = (Line1.X2 = Line2.X2)
            If lvMatch Then
                lvMatch = (Line1.Y2 = Line2.Y2)
                If lvMatch Then
                    Return 2
                End If
            End If

            Return False
        End Function
        ''' <summary>
        ''' Returns half of (Base1 + Base2) times Altitude; bases 4 and 6 with altitude 2 give 10.
        ''' </summary>
        Public Shared Function ParallelogramArea(ByVal Base1 As Double, ByVal Base2 As Double, ByVal Altitude As Double) As Double
            Dim lvSum As Double = Base1 + Base2
            lvSum *= Altitude
            lvSum *= 0.5
            Return lvSum
        End Function

        ''' <summary>
        ''' 2πr, with 2π written to double precision.
        ''' </summary>
        Public Shared Function CircleCircumference(ByVal Radius As Double) As Double
            Return 6.283185307179586 * Radius
        End Function
        Public Shared Function CircleArea(ByVal Radius As Double) As Double
            Return 3.141592653589793 * (Radius * Radius)
        End Function

        ''' <summary>
        ''' Returns Length cubed, so 2 gives 8.
        ''' </summary>
        Public Shared Function CubeArea(ByVal Length As Double) As Double
            Return Length * Length * Length
        End Function

        ''' <summary>
        ''' Product of the three edges; argument order does not change the result.
        ''' </summary>
        Public Shared Function CuboidArea(ByVal Length As Double, ByVal Height As Double, ByVal Depth As Double) As Double
            Return Length * Depth * Height
        End Function

        ''' <summary>
        ''' π r² times Height; radius 1 and height 2 give about 6.283.
        ''' </summary>
        Public Shared Function CylinderArea(ByVal Height As Double, ByVal Radius As Double) As Double
            Return 3.141592653589793 * (Radius * Radius) * Height
        End Function

        ''' <summary>
        ''' Length is Single and widens to Double before the multiplication.
        ''' </summary>
        Public Shared Function PrismArea(ByVal BaseArea As Double, ByVal Length As Single) As Double
            Return BaseArea * Length
        End Function
    End Class
End Namespace
