Namespace Geom
Public Class Tools
    ''' <summary>
    ''' True when segment a1-a2 and segment b1-b2 share at least one point. Touching, an end point
    ''' on the other segment and collinear overlap all count as meeting.
    ''' </summary>
    Public Shared Function DoSegmentsIntersect(a1 As Point, a2 As Point, b1 As Point, b2 As Point) As Boolean
        Dim d1 = orientation(b1, b2, a1)
        Dim d2 = orientation(b1, b2, a2)
        Dim d3 = orientation(a1, a2, b1)
        Dim d4 = orientation(a1, a2, b2)
        If d1 * d2 < 0 AndAlso d3 * d4 < 0 Then Return True
        Return (d1 = 0 AndAlso onSegment(b1, b2, a1)) OrElse (d2 = 0 AndAlso onSegment(b1, b2, a2)) _
            OrElse (d3 = 0 AndAlso onSegment(a1, a2, b1)) OrElse (d4 = 0 AndAlso onSegment(a1, a2, b2))
    End Function

    ''' <summary>
    ''' Sign of the cross product (q - p) x (r - p): 1 counterclockwise, -1 clockwise, 0 collinear.
    ''' </summary>
    Private Shared Function orientation(p As Point, q As Point, r As Point) As Integer
        Return Math.Sign((q.x - p.x) * (r.y - p.y) - (q.y - p.y) * (r.x - p.x))
    End Function

    ''' <summary>
    ''' For a point r collinear with p-q: whether it lies within the segment's bounding box.
    ''' </summary>
    Private Shared Function onSegment(p As Point, q As Point, r As Point) As Boolean
        Return r.x >= Math.Min(p.x, q.x) AndAlso r.x <= Math.Max(p.x, q.x) AndAlso
            r.y >= Math.Min(p.y, q.y) AndAlso r.y <= Math.Max(p.y, q.y)
    End Function
End Class
End Namespace
