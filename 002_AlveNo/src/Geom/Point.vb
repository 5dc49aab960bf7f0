Namespace Geom
Public Class Point
    ''' <summary>
    ''' Point constructor. Sets x and y to 0.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        _x = 0.0
        _y = 0.0
    End Sub

    ''' <summary>
    ''' Constructs a point from x/y values.
    ''' </summary>
    ''' <param name="x"></param>
    ''' <param name="y"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal x As Double, ByVal y As Double)
        _x = x
        _y = y
    End Sub

    ''' <summary>
    ''' Point constructor from a double array
    ''' </summary>
    ''' <param name="p">array with x/y values [x,y]</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal p As Double())
        ' The array needs at least two elements, and any further elements are ignored.
        _x = p(0)
        _y = p(1)
    End Sub

    Private _x As Double
    Public Property x() As Double
        Get
            Return Me._x
        End Get
        Set(ByVal value As Double)
            Me._x = value
        End Set
    End Property

    Private _y As Double
    Public Property y() As Double
        Get
            Return Me._y
        End Get
        Set(ByVal value As Double)
            Me._y = value
        End Set
    End Property

    Public Shared Operator +(ByVal p As Point, ByVal v As Vector) As Point
        ' The operator returns a new point, and the operand p is not changed.
        Return New Point(x:=p.x + v.x, y:=p.y + v.y)
    End Operator

    Public Function addVector(ByVal v As Vector) As Point
        Dim np As New Point
        np.x = Me.x + v.x
        np.y = Me.y + v.y
        Return np
    End Function

    ''' <summary>
    ''' Reads/Writes the point definition string in the form {x y}
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property DefinitionString As String
        Get
            Dim str As String = String.Format(System.Globalization.CultureInfo.InvariantCulture, _
                                              "{0} {1}", Me.x, Me.y)
            Return str
        End Get
        Set(value As String)
            Dim p() As String
            Dim count As Integer

            'Trim string and split into string array
            Try
                ' Only spaces separate the values, and runs of spaces count as one. Tabs or commas
                ' make the text fail to parse.
                p = value.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
                count = p.Count

                'Quit if the string does not contain the correct number of elements (!= 2)
                If count <> 2 Then
                    Throw New FormatException(String.Format("Malformatted point definition string:{0}", value))
                End If

                'Started parsing the values
                Dim dx As Double = 0
                ' Invariant culture means the decimal separator is always a dot.
                dx = Double.Parse(p(0), Globalization.CultureInfo.InvariantCulture)
                Dim dy As Double = 0
                dy = Double.Parse(p(1), Globalization.CultureInfo.InvariantCulture)

                'No errors, assign attribute values
                Me.x = dx
                Me.y = dy
            Catch ex As Exception
                ' Any failure, including a null string, is raised as a FormatException that wraps
                ' the cause.
                Throw New FormatException(String.Format("Malformatted point definition string:{0}", value), ex)
            End Try
        End Set
    End Property

    Public Overrides Function GetHashCode() As Integer
        ' Long arithmetic keeps the sums from overflowing, and each Mod keeps the value within
        ' plus or minus 46684437, so CInt cannot overflow. Points that are equal by Equals have
        ' the same x and y, so they get the same hash.
        Return CInt((((17L * 23 + Me._x.GetHashCode()) Mod 46684437) * 23 + Me._y.GetHashCode()) Mod 46684437)
    End Function

    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        If Object.ReferenceEquals(Me, obj) = True Then Return True
        ' The types must match exactly, so a Point never equals an instance of a derived class.
        If ((obj Is Nothing) OrElse (Me.GetType() IsNot obj.GetType())) Then Return False

        Dim b As Point = DirectCast(obj, Point)
        ' Coordinates are compared exactly, with no tolerance.
        If Me.x <> b.x Then Return False
        If Me.y <> b.y Then Return False
        Return True
    End Function

    ''' <summary>
    ''' Calculates the geometric distance between a point and a line defined by the start- and an endpoint
    ''' </summary>
    ''' <param name="startPoint"></param>
    ''' <param name="endPoint"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function pointDistanceFromSegment(ByVal startPoint As Geom.Point, ByVal endPoint As Geom.Point) As Double
        Dim vline As New Vector(startPoint, endPoint)
        Dim vp As New Vector(startPoint, Me)
        Dim dot1 As Double = vp.dot(vline) 'vp dot vline
        Dim dot2 As Double = vline.dot(vline) 'vline dot vline

        ' When the point lies behind the start, the start point is the nearest point. A
        ' zero-length segment (dot2 = 0) also ends here, because dot1 is then 0.
        If dot1 <= 0 Then 'vp and vline are pointing in opposite directions
            Return vp.length
        End If
        ' dot1 >= dot2 means the projection parameter t is at least 1, so the end point is the
        ' nearest point.
        If dot2 <= dot1 Then 'the length of vline is smaller than the length of vp
            Dim tvp As New Vector(Me, endPoint)
            Return tvp.length

        End If

        'Return the vector to the projection of p on the line defined by start- and endpoint
        Dim t As Double = dot1 / dot2
        ' Example: start (0,0), end (4,0) and this point (2,3) give dot1 = 8, dot2 = 16 and t =
        ' 0.5. The projection is (2,0), so the distance is 3.
        Dim projection As Point = startPoint.toVector.add(vline.multiply(t)).toPoint
        Dim v As New Vector(Me, projection)
        Return v.length
    End Function

    ''' <summary>
    ''' Rotates a point around a center point by the angle alpha [rad]
    ''' </summary>
    ''' <remarks></remarks>
    Function rotate(ByVal center As Point, ByVal alphaRad As Double) As Point
        Dim p0 As Point
        Dim prot As New Point

        'No need to rotate if the angle is a multiple of 2*pi (360°)
        If Math.IEEERemainder(alphaRad, 2 * Math.PI) = 0.0 Then Return Me

        'First translate p to origin
        p0 = Me.translate(center.toVector.multiply(-1))

        'rotate p0 around origin
        prot.x = Math.Cos(alphaRad) * p0.x - Math.Sin(alphaRad) * p0.y
        ' A positive angle turns counterclockwise when the y axis points up. Rotating (1,0) by
        ' pi/2 about the origin gives about (0,1), because Cos(pi/2) is not exactly zero.
        prot.y = Math.Sin(alphaRad) * p0.x + Math.Cos(alphaRad) * p0.y

        'move prot back
        prot = prot.translate(center.toVector)


        Return prot
    End Function

    Function translate(ByVal dx As Double, ByVal dy As Double) As Point
        Dim p As New Point
        p.x = Me.x + dx
        p.y = Me.y + dy
        Return p
    End Function

    Function translate(ByVal v As Vector) As Point
        Return Me.translate(dx:=v.x, dy:=v.y)
    End Function

    Public Overrides Function ToString() As String
        ' This uses the current culture. Use DefinitionString for text that must parse back.
        Return String.Format("{0} {1}", _x, _y)
    End Function

    Function toVector() As Vector
        Return New Vector(x:=Me.x, y:=Me.y)
    End Function

    ''' <summary>
    ''' Returns the points from "points" that are closest to the current point.
    ''' </summary>
    ''' <param name="points"></param>
    ''' <param name="numberOfClosestPoints"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function FindClosestPoints(ByVal points As List(Of Point), ByVal numberOfClosestPoints As Integer) As List(Of Point)
        ' OrderBy is stable, so points at equal distance keep their input order. A count larger
        ' than the list returns every point, and zero or a negative count returns an empty list.
        Return (From p As Point In points
                       Order By Distance(p, Me)
                       Take (numberOfClosestPoints)).ToList()
    End Function

    ''' <summary>
    ''' Returns the Keys of the closest points to "Me"
    ''' </summary>
    ''' <param name="points"></param>
    ''' <param name="numberOfClosestPoints"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function FindClosestPointKeys(ByVal points As AlveNo.Core.WMDictionary(Of String, Point), ByVal numberOfClosestPoints As Integer) As List(Of String)
        Dim keysAndValues = (From pair As KeyValuePair(Of String, Point)
                                     In points
                                     Order By Distance(pair.Value, Me)
                                     Take numberOfClosestPoints)
        Return (From pair As KeyValuePair(Of String, Point) In keysAndValues Select pair.Key).ToList()
    End Function

    ''' <summary>
    ''' Tue doppelte Version mit ToList()
    ''' </summary>
    ''' <param name="points"></param>
    ''' <param name="numberOfClosestPoints"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function FindClosestPointKeyValuePairs(ByVal points As AlveNo.Core.WMDictionary(Of String, Point), ByVal numberOfClosestPoints As Integer) As List(Of KeyValuePair(Of String, Point))
        Return (From pair As KeyValuePair(Of String, Point)
                       In points
                       Order By Distance(pair.Value, Me)
                       Take numberOfClosestPoints).ToList()
    End Function

    Function FindClosestPointDictionary(ByVal points As AlveNo.Core.WMDictionary(Of String, Point), ByVal numberOfClosestPoints As Integer) As AlveNo.Core.WMDictionary(Of String, Point)
        Dim ps As List(Of KeyValuePair(Of String, Point)) = _
            (From pair As KeyValuePair(Of String, Point) In points
          Order By Distance(pair.Value, Me) Take numberOfClosestPoints).ToList()

        Dim selection As New AlveNo.Core.WMDictionary(Of String, Point)
        For Each pair As KeyValuePair(Of String, Point) In ps
            selection.Add(pair.Key, pair.Value)
        Next

        Return selection
    End Function

    ''' <summary>
    ''' Returns the distance between point p1 and point p2 in the x plane
    ''' </summary>
    ''' <param name="p1"></param>
    ''' <param name="p2"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function DistanceX(ByVal p1 As Point, ByVal p2 As Geom.Point) As Double
        Return Math.Abs(p2.x - p1.x)
    End Function

    ''' <summary>
    ''' Returns the distance between point p1 and point p2 in the y plane
    ''' </summary>
    ''' <param name="p1"></param>
    ''' <param name="p2"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function DistanceY(ByVal p1 As Point, ByVal p2 As Point) As Double
        Return Math.Abs(p2.y - p1.y)
    End Function

    ''' <summary>
    ''' Returns the geometric distance between the points p1 and p2
    ''' </summary>
    ''' <param name="p1"></param>
    ''' <param name="p2"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function Distance(ByVal p1 As Point, ByVal p2 As Point) As Double
        ' Distance uses only its two arguments and ignores the instance it is called on.
        Dim dx As Double = p2.x - p1.x
        Dim dy As Double = p2.y - p1.y
        Return Math.Sqrt(dx * dx + dy * dy)
    End Function

    ''' <summary>
    ''' Returns the distance between the current and the provided point
    ''' </summary>
    ''' <param name="p"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function DistanceToPoint(ByVal p As Point)
        Return Distance(Me, p)
    End Function
End Class

End Namespace
