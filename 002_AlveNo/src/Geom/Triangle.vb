Namespace Geom
Public Class Triangle
    Public A As Point
    Public B As Point
    Public C As Point

    Public Sub New()
        A = New Point
        B = New Point
        C = New Point
    End Sub

    Public Sub New(a As Point, b As Point, c As Point)
        Me.A = a
        Me.B = b
        Me.C = c
    End Sub

    ''' <summary>
    ''' Half the absolute cross product, so vertex order does not matter. Example: (0,0),(4,0),(0,3)
    ''' gives 0.5 * |4 * 3| = 6.
    ''' </summary>
    Public Function Area() As Double
        'https://www.geeksforgeeks.org/program-for-area-of-a-triangle/
        Area = 0.5 * Math.Abs(A.x * (B.y - C.y) + B.x * (C.y - A.y) + C.x * (A.y - B.y))
    End Function

    Public Function PointInTriangle(testPoint As Point) As Boolean
        'Berechnet ob ein Punkt innerhalb des Dreiecks liegt
        'https://math.stackexchange.com/questions/51326/determining-if-an-arbitrary-point-lies-inside-a-triangle-defined-by-three-points
        'This method uses barycentric coordinates to test if a point is inside a triangle.
        'A triangle has three vertices, let's call them P1, P2 and P3. 
        'Each vertex in a triangle has barycentric coordinates, so a point inside the triangle is a weighted average of the three vertices. 
        'If s, t and (1-st) are the weights you get:
        Dim s As Double = (B.y - C.y) * (A.x - C.x) + (C.x - B.x) * (A.y - C.y)
        ' s is twice the signed area. For collinear vertices s is 0, t and u become infinite or
        ' NaN, and the test below returns False.
        Dim t As Double = ((B.y - C.y) * (testPoint.x - C.x) + (C.x - B.x) * (testPoint.y - C.y)) / s
        Dim u As Double = ((C.y - A.y) * (testPoint.x - C.x) + (A.x - C.x) * (testPoint.y - C.y)) / s
        Dim v As Double = 1 - t - u
        ' Points on an edge or a vertex count as inside.
        Return t >= 0 AndAlso t <= 1 AndAlso u >= 0 AndAlso u <= 1 AndAlso v >= 0 AndAlso v <= 1
    End Function
End Class
End Namespace
