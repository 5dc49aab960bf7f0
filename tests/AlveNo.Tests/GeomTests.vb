Imports AlveNo.Geom

''' <summary>
''' Part 002: the geometry of Geom, WMDictionary and Margin.
''' </summary>
Public Class GeomTests
    <Fact>
    Public Sub PointDistanceFromSegmentUsesProjectionOrNearestEnd()
        Dim a As New Point(0, 0), b As New Point(4, 0)
        ' Segment (0, 0)-(4, 0): (2, 3) projects inside at (2, 0), distance 3; (-3, 4) projects
        ' before the start, so √(9 + 16) = 5 to (0, 0); (7, 4) lies past the end, √(3² + 4²) = 5
        ' to (4, 0).
        Assert.Equal(3.0, New Point(2, 3).pointDistanceFromSegment(a, b), 9)
        Assert.Equal(5.0, New Point(-3, 4).pointDistanceFromSegment(a, b), 9)
        Assert.Equal(5.0, New Point(7, 4).pointDistanceFromSegment(a, b), 9)
    End Sub

    <Fact>
    Public Sub PointRotatesCounterclockwiseAroundCentre()
        ' Relative to the centre, (2, 1) is (1, 0); a quarter turn counterclockwise makes it (0,
        ' 1), so the point lands at (1, 2).
        Dim p = New Point(2, 1).rotate(New Point(1, 1), Math.PI / 2)
        Assert.Equal(1.0, p.x, 9)
        Assert.Equal(2.0, p.y, 9)
    End Sub

    <Fact>
    Public Sub PointDefinitionStringRoundTripsAndRejectsBadText()
        Dim p As New Point(1.5, -2)
        ' The text is x and y separated by one space; on parsing, surrounding and repeated blanks
        ' are ignored, while a non-number or a third value throws FormatException.
        Assert.Equal("1.5 -2", p.DefinitionString)
        p.DefinitionString = "  3.25   4 "
        Assert.Equal(New Point(3.25, 4), p)
        Assert.Throws(Of FormatException)(Sub() p.DefinitionString = "x 2")
        Assert.Throws(Of FormatException)(Sub() p.DefinitionString = "1 2 3")
    End Sub

    <Fact>
    Public Sub VectorOperations()
        Dim v As New Vector(3, 4)
        Assert.Equal(5.0, v.length)
        ' (2, 3) projected on (4, 0) is (2, 0); the 2D cross of (1, 0) and (0, 1) is 1·1 - 0·0 =
        ' 1; normal(True) of (2, 0) is the unit vector turned left, (0, 1).
        Assert.Equal(2.0, New Vector(2, 3).project(New Vector(4, 0)).x, 9)
        Assert.Equal(1.0, New Vector(1, 0).cross(New Vector(0, 1)))
        Dim n = New Vector(2, 0).normal(True)
        Assert.Equal(0.0, n.x, 9)
        Assert.Equal(1.0, n.y, 9)
        ' Setting the length scales the vector along its direction: (3, 4) has length 5, so length
        ' 10 doubles it to (6, 8).
        v.length = 10
        Assert.Equal(6.0, v.x, 9)
        ' The test expects DivideByZeroException for a projection onto the zero vector, which
        ' plain Double division would not raise.
        Assert.Throws(Of DivideByZeroException)(Function() v.project(New Vector(0, 0)))
    End Sub

    <Fact>
    Public Sub LineIntersectCrossingLines()
        Dim l1 As New Line(New Point(0, 0), New Point(2, 0))
        Dim l2 As New Line(New Point(1, -1), New Point(1, 1))
        Dim t As Double? = Nothing
        ' t is the parameter along l1: (0, 0) + 0.5·(2, 0) = (1, 0), where the vertical l2
        ' crosses.
        Dim p = l1.Intersect(l2, out_intersectionParameter:=t)
        Assert.Equal(1.0, p.x, 9)
        Assert.Equal(0.0, p.y, 9)
        Assert.Equal(0.5, t.Value, 9)
    End Sub

    <Fact>
    Public Sub LineIntersectParallelAndIdenticalLines()
        Dim l1 As New Line(New Point(0, 0), New Point(2, 0))
        Assert.Throws(Of InvalidOperationException)(Function() l1.Intersect(New Line(New Point(0, 1), New Point(2, 1))))
        ' Distinct parallel lines throw whether or not identical lines are allowed.
        Assert.Throws(Of InvalidOperationException)(Function() l1.Intersect(New Line(New Point(0, 1), New Point(2, 1)), allowIdenticalLines:=True))
        ' A parallel line through the origin is not the line y = 1.
        Assert.Throws(Of InvalidOperationException)(Function() New Line(New Point(0, 1), New Point(2, 1)).Intersect(l1, allowIdenticalLines:=True))
        Dim parallel As Boolean
        Dim endParam As Double? = Nothing
        ' Collinear segments: the point returned is l2's start (1, 0), and endParam places l2's
        ' end (1.5, 0) on l1 as 1.5 / 2 = 0.75.
        Dim p = l1.Intersect(New Line(New Point(1, 0), New Point(1.5, 0)), allowIdenticalLines:=True,
                             out_linesParallel:=parallel, out_endPointParameterIfIdentical:=endParam)
        Assert.True(parallel)
        Assert.Equal(1.0, p.x, 9)
        Assert.Equal(0.75, endParam.Value, 9)
    End Sub

    <Fact>
    Public Sub LineIntersectSegmentModeMissesOutsideSegments()
        Dim l1 As New Line(New Point(0, 0), New Point(2, 0))
        ' In segment mode a crossing past l1's end gives Nothing, one exactly at the end point (2,
        ' 0) counts, and ignoreEndPoints drops that one too.
        Assert.Null(l1.Intersect(New Line(New Point(3, -1), New Point(3, 1)), withinDirectionVectorsLength:=True))
        Assert.NotNull(l1.Intersect(New Line(New Point(2, -1), New Point(2, 1)), withinDirectionVectorsLength:=True))
        Assert.Null(l1.Intersect(New Line(New Point(2, -1), New Point(2, 1)), withinDirectionVectorsLength:=True, ignoreEndPoints:=True))
    End Sub

    <Fact>
    Public Sub LineOffsetMovesToTheRightOfDirection()
        Dim l As New Line(New Point(0, 0), New Point(4, 0))
        ' Right of the direction (4, 0) is -y, so the offset line lies at y = -2; a new line is
        ' returned and l keeps y = 0.
        Dim o = l.OffsetLine(2)
        Assert.Equal(-2.0, o.StartPoint.y, 9)
        Assert.Equal(4.0, o.EndPoint.x, 9)
        Assert.Equal(0.0, l.StartPoint.y)
    End Sub

    <Fact>
    Public Sub RectangleIncludePointAndSegments()
        Dim r As New Rectangle()
        r.includePoint(New Point(1, 1))
        r.includePoint(New Point(5, 3))
        r.includePoint(New Point(3, -1))
        Assert.Equal(New Point(1, -1), r.pMin)
        Assert.Equal(New Point(5, 3), r.pMax)
        ' After the three points the box spans x 1 to 5 and y -1 to 3; ContainsSegment needs both
        ' ends inside, so (6, 3) fails.
        Assert.True(r.ContainsSegment(New Point(2, 0), New Point(5, 3)))
        Assert.False(r.ContainsSegment(New Point(2, 0), New Point(6, 3)))
        ' DoesSegmentIntersect asks whether the segment meets the boundary: (0, 0)-(2, 0) enters
        ' at x = 1 and (5, 3)-(7, 7) touches the corner, while (2, 0)-(3, 1) lies wholly inside
        ' and (6, 0)-(7, 5) wholly outside.
        Assert.True(r.DoesSegmentIntersect(New Point(0, 0), New Point(2, 0)))
        Assert.True(r.DoesSegmentIntersect(New Point(5, 3), New Point(7, 7)))
        Assert.False(r.DoesSegmentIntersect(New Point(2, 0), New Point(3, 1)))
        Assert.False(r.DoesSegmentIntersect(New Point(6, 0), New Point(7, 5)))
        ' A first corner set on an empty rectangle is not shared by the second.
        Dim grown As New Rectangle With {.P1 = New Point(1, 1)}
        grown.includePoint(New Point(5, 3))
        Assert.Equal(New Point(1, 1), grown.pMin)
        Assert.Equal(New Point(5, 3), grown.pMax)
    End Sub

    <Fact>
    Public Sub HashCodesDoNotOverflow()
        Dim l As New Line(New Point(0, 0), New Point(-2, -1))
        ' Equal lines with negative coordinates must hash alike without an OverflowException,
        ' which VB integer arithmetic raises by default.
        Assert.Equal(l.GetHashCode, New Line(New Point(0, 0), New Point(-2, -1)).GetHashCode)
    End Sub

    <Fact>
    Public Sub SegmentsIntersectWhenCrossingTouchingOrOverlapping()
        ' In order: an X crossing, a shared end point (2, 0), collinear overlap from 1 to 2,
        ' collinear with a gap from 2 to 3, and a vertical segment that stops at y = 1 above the
        ' first.
        Assert.True(Tools.DoSegmentsIntersect(New Point(0, 0), New Point(2, 2), New Point(0, 2), New Point(2, 0)))
        Assert.True(Tools.DoSegmentsIntersect(New Point(0, 0), New Point(2, 0), New Point(2, 0), New Point(3, 5)))
        Assert.True(Tools.DoSegmentsIntersect(New Point(0, 0), New Point(2, 0), New Point(1, 0), New Point(3, 0)))
        Assert.False(Tools.DoSegmentsIntersect(New Point(0, 0), New Point(2, 0), New Point(3, 0), New Point(4, 0)))
        Assert.False(Tools.DoSegmentsIntersect(New Point(0, 0), New Point(2, 0), New Point(1, 1), New Point(1, 3)))
    End Sub

    <Fact>
    Public Sub TriangleAreaAndPointInTriangle()
        Dim t As New Triangle(New Point(0, 0), New Point(4, 0), New Point(0, 3))
        ' Area is 4 · 3 / 2 = 6; a point on the edge, (2, 0), counts as inside, and (3, 3) lies
        ' beyond the hypotenuse.
        Assert.Equal(6.0, t.Area())
        Assert.True(t.PointInTriangle(New Point(1, 1)))
        Assert.True(t.PointInTriangle(New Point(2, 0)))
        Assert.False(t.PointInTriangle(New Point(3, 3)))
        Assert.Equal(18.0, New TriangularPrism(t, 2, 5, 3).Volume())
    End Sub

    <Fact>
    Public Sub Vector3DOperations()
        ' (1, 0, 0) × (0, 1, 0) = (0, 0, 1); (3, 4, 0) has length 5, so its unit vector starts
        ' with 0.6.
        Dim c = New Vector3D(1, 0, 0).crossProduct(New Vector3D(0, 1, 0))
        Assert.Equal(1.0, c.z)
        Dim u = New Vector3D(3, 4, 0).unitVector
        Assert.Equal(0.6, u.x, 9)
        ' Codirectional means a positive multiple: (2, 0, 0) and (3, 3, 3) pass, and the opposite
        ' (-1, 0, 0) does not.
        Assert.True(New Vector3D(1, 0, 0).IsCodirectionalTo(New Vector3D(2, 0, 0)))
        Assert.False(New Vector3D(1, 0, 0).IsCodirectionalTo(New Vector3D(-1, 0, 0)))
        Assert.True(New Vector3D(1, 1, 1).IsCodirectionalTo(New Vector3D(3, 3, 3)))
        ' Built from two points, the vector is their difference, (3, 4, 0), and toPoint gives it
        ' back as a point with y = 4.
        Dim p = New Vector3D(New Point3d(1, 1, 1), New Point3d(4, 5, 1)).toPoint
        Assert.Equal(4.0, p.y)
    End Sub

    <Fact>
    Public Sub MarginLtrbParsesAllOrSides()
        Dim m As New Margin
        ' A single value in parentheses sets all four sides; four values are left, top, right and
        ' bottom, so width is left + right = 1 + 3 = 4; text without parentheses leaves the sides
        ' as they were.
        m.ltrb = "(5)"
        Assert.Equal(5.0, m.bottom)
        m.ltrb = "(1;2;3;4)"
        Assert.Equal("(1;2;3;4)", m.ltrb)
        Assert.Equal(4.0, m.width)
        m.ltrb = "7;8"
        Assert.Equal(1.0, m.left)
    End Sub
End Class
