' Keeps an axis-aligned rectangle as two opposite corners in either order, computing its extremes
' on demand, and grows it to cover points. An empty rectangle takes its first point or corner for
' both corners. cornerPoints walks the outline, which DoesSegmentIntersect then tests edge by
' edge.
Namespace Geom
Public Class Rectangle
    ''' <summary>
    ''' True until a corner is set or a point is included; the constructor taking coordinates clears
    ''' it at once.
    ''' </summary>
    Private _isEmpty As Boolean
    Private _p1 As New Point
    Private _p2 As New Point

    Public Sub New()
        _isEmpty = True
    End Sub

    Public Sub New(X1 As Double, Y1 As Double, X2 As Double, Y2 As Double)
        _p1.x = X1
        _p1.y = Y1
        _p2.x = X2
        _p2.y = Y2
        _isEmpty = False
    End Sub

    Public Property P1 As Point
        Get
            Return _p1
        End Get
        Set(value As Point)
            _p1 = value
            ' On an empty rectangle, setting one corner also sets the other to a copy of it. The
            ' rectangle then starts as the single point rather than stretching to the default
            ' second corner.
            If _isEmpty = True Then _p2 = New Point(value.x, value.y)
            _isEmpty = False
        End Set
    End Property

    Public Property P2 As Point
        Get
            Return _p2
        End Get
        Set(value As Point)
            _p2 = value
            If _isEmpty = True Then _p1 = New Point(value.x, value.y)
            _isEmpty = False
        End Set
    End Property

    Public ReadOnly Property pMax As Point
        Get
            Return New Point(xMax, yMax)
        End Get
    End Property

    Public ReadOnly Property pMin As Point
        Get
            Return New Point(xMin, yMin)
        End Get
    End Property

    ''' <summary>
    ''' P1 and P2 need not be ordered, so each extreme compares both corners.
    ''' </summary>
    Public ReadOnly Property xMax As Double
        Get
            Dim max As Double = P1.x
            If P2.x > max Then max = P2.x
            Return max
        End Get
    End Property

    Public ReadOnly Property xMin As Double
        Get
            Dim min As Double = P1.x
            If P2.x < min Then min = P2.x
            Return min
        End Get
    End Property

    Public ReadOnly Property yMax As Double
        Get
            Dim max As Double = P1.y
            If P2.y > max Then max = P2.y
            Return max
        End Get
    End Property

    Public ReadOnly Property yMin As Double
        Get
            Dim min As Double = P1.y
            If P2.y < min Then min = P2.y
            Return min
        End Get
    End Property

    Overrides Function GetHashCode() As Integer
        Return ((((17 * 23 + _p1.GetHashCode()) Mod 46684437) * 23 + _p2.GetHashCode()) Mod 46684437)
    End Function

    ''' <summary>
    ''' Assigns through the P1 and P2 getters, which return the stored Point objects, so each axis
    ''' keeps its corner orientation. The lower corner takes a smaller value, then the check is
    ''' redone against the updated corners for a larger one. For P1=(5,0), P2=(1,4) and p=(7,-2), P1
    ''' becomes (7,-2) and P2 stays (1,4).
    ''' </summary>
    Public Sub includePoint(p As Point)
        If _isEmpty = True Then
            P1.x = p.x
            P1.y = p.y
            P2.x = p.x
            P2.y = p.y
            _isEmpty = False
            Exit Sub
        End If
        If P1.x < P2.x Then
            If p.x < P1.x Then P1.x = p.x
        Else
            If p.x < P2.x Then P2.x = p.x
        End If
        If P1.x > P2.x Then
            If p.x > P1.x Then P1.x = p.x
        Else
            If p.x > P2.x Then P2.x = p.x
        End If
        If P1.y < P2.y Then
            If p.y < P1.y Then P1.y = p.y
        Else
            If p.y < P2.y Then P2.y = p.y
        End If
        If P1.y > P2.y Then
            If p.y > P1.y Then P1.y = p.y
        Else
            If p.y > P2.y Then P2.y = p.y
        End If
    End Sub

    ''' <summary>
    ''' Lists corners in perimeter order, so each entry and the next, wrapping from last to first,
    ''' form an edge; the first and third entries are the stored corner objects themselves.
    ''' </summary>
    Public Function cornerPoints() As List(Of Point)
        Dim pList As New List(Of Point)
        pList.Add(P1)
        pList.Add(New Point(P1.x, P2.y))
        pList.Add(P2)
        pList.Add(New Point(P2.x, P1.y))
        Return pList
    End Function

    ''' <summary>
    ''' Tests the four edges in turn with Tools.DoSegmentsIntersect and stops at the first hit, so
    ''' the result rests only on edge crossings as that helper decides them.
    ''' </summary>
    Public Function DoesSegmentIntersect(startPoint As Point, endPoint As Point) As Boolean
        Dim cps As List(Of Point) = cornerPoints()
        Dim shp As Boolean
        Dim First As Boolean = True
        For i As Integer = 0 To 3
            If First Then
                shp = Tools.DoSegmentsIntersect(cps(i), cps((i + 1) Mod 4), startPoint, endPoint)
                First = False
            Else
                shp = shp OrElse Tools.DoSegmentsIntersect(cps(i), cps((i + 1) Mod 4), startPoint, endPoint)
            End If
            If shp Then Exit For
        Next
        Return shp
    End Function

    ''' <summary>
    ''' Both endpoints must lie within the closed bounds; since the rectangle is convex, the whole
    ''' segment then lies inside.
    ''' </summary>
    Public Function ContainsSegment(startPoint As Point, endPoint As Point) As Boolean
        Return startPoint.x >= xMin _
            AndAlso startPoint.x <= xMax _
            AndAlso startPoint.y >= yMin _
            AndAlso startPoint.y <= yMax _
            AndAlso endPoint.x >= xMin _
            AndAlso endPoint.x <= xMax _
            AndAlso endPoint.y >= yMin _
            AndAlso endPoint.y <= yMax
    End Function
End Class
End Namespace
