' Models a 2D line or segment as a start point plus a direction vector, with the end point derived
' as start plus direction rather than stored. Properties expose and change these two vectors, and
' end point, midpoint, angle and length are recomputed from them on each read. Intersect is the
' core routine: it solves both lines in parametric form, where parameter 0 is a line's start and 1
' its end. ClosestPoint reuses it with a helper line built from Direction.normal(True). OffsetLine
' and ReverseDirection produce shifted or flipped lines from the same two vectors.
Option Explicit On

Namespace Geom
''' <summary>
''' Represents a line in 2d space. Defined through a start point and a direction vector from point to point.
''' The length of the direction vector is defined by p2-p1.
''' </summary>
Public Class Line


	''' <summary>
	''' Only the start point and the direction are stored, so changing either one moves the end
	''' point, midpoint and length with it.
	''' </summary>
	Private _directionVector As New Vector
	Private _StartPoint As New Vector

    Public Sub New()
        _StartPoint = New Vector()
        _directionVector = New Vector()
    End Sub
    Public Sub New(ByVal StartPointX As Double, ByVal StartPointY As Double, ByVal DirectionX As Double, ByVal DirectionY As Double)
        _StartPoint = New Vector(StartPointX, StartPointY)
        _directionVector = New Vector(DirectionX, DirectionY)

    End Sub
    Public Sub New(ByVal StartPoint As Point, ByVal EndPoint As Point)

        _StartPoint = New Vector(StartPoint.x, StartPoint.y)
        _directionVector = New Vector(StartPoint, EndPoint)
    End Sub
    Public Sub New(ByVal StartPoint As Point, ByVal Direction As Vector)
        _StartPoint = New Vector(StartPoint.x, StartPoint.y)
        _directionVector = Direction
    End Sub

    Public ReadOnly Property angle() As Double
        Get
            ' Atan2 gives degrees from -180 to 180, measured from the x axis; a direction of (0,
            ' 1) yields 90, and a zero direction yields 0.
            Return Math.Atan2(Direction.y, Direction.x) * 180 / Math.PI
        End Get
    End Property
    Public Property Direction() As Vector
        Get
            Return _directionVector
        End Get
        Set(ByVal value As Vector)
            _directionVector = value
        End Set
    End Property
    Public Property dx() As Double
        Get
            Return _directionVector.x
        End Get
        Set(ByVal value As Double)
            _directionVector.x = value
        End Set
    End Property
    Public Property dy() As Double
        Get
            Return _directionVector.y
        End Get
        Set(ByVal value As Double)
            _directionVector.y = value
        End Set
    End Property
    Public Property EndPoint() As Vector
        Get
            Return _StartPoint.add(Direction)
        End Get
        Set(ByVal value As Vector)
            ' Setting the end keeps the start fixed and rewrites the direction in place: start (1,
            ' 1) and new end (4, 5) give direction (3, 4).
            Direction.x = value.x - StartPoint.x
            Direction.y = value.y - StartPoint.y
        End Set
    End Property

    Public ReadOnly Property Midpoint() As Vector
        Get
            Return New Vector((StartPoint.x + EndPoint.x) / 2, (StartPoint.y + EndPoint.y) / 2)
        End Get

    End Property
    Public Property StartPoint() As Vector
        Get
            Return _StartPoint
        End Get
        Set(ByVal value As Vector)
            _StartPoint = value
        End Set
    End Property
    Public Property StartPointX() As Double
        Get
            Return _StartPoint.x
        End Get
        Set(ByVal value As Double)
            _StartPoint.x = value
        End Set
    End Property
    Public Property StartPointY() As Double
        Get
            Return _StartPoint.y
        End Get
        Set(ByVal value As Double)
            _StartPoint.y = value
        End Set
    End Property

    ''' <summary>
    ''' With Intersect's default arguments both lines are unbounded, so the result can lie beyond
    ''' this segment's ends; a zero direction makes the cross product zero, so Intersect throws.
    ''' </summary>
    Public Function ClosestPoint(ByVal P As Vector) As Point
        Dim temp As New Line
        temp.StartPoint = P
        temp.Direction = Direction.normal(True)

        Return Intersect(temp)

    End Function

    Public Overrides Function GetHashCode() As Integer
        ' Built from the hashes of the current start and end points, so the value changes whenever
        ' the start or the direction changes.
        Return (((17 * 23 + StartPoint.GetHashCode) Mod 46684437) * 23 + EndPoint.GetHashCode) Mod 46684437
    End Function
    Public Sub ReverseDirection()
        ' The end must be read before the direction is negated, because EndPoint is computed from
        ' Direction; start (0, 0) with direction (2, 1) becomes start (2, 1) with direction (-2,
        ' -1), covering the same segment.
        Dim temp_StartPoint = EndPoint
        Direction = Direction.multiply(-1)
        StartPoint = temp_StartPoint
    End Sub
    Public ReadOnly Property segmentLength()
        Get
            Return Direction.length
        End Get
    End Property

    ''' <summary>
    ''' Solves start + t*Direction = other.start + u*other.Direction and returns the point at t,
    ''' passing t and u back through the out parameters. Example: this line from (0, 0) along (2, 0)
    ''' and the other from (1, -1) along (0, 2) give t = u = 0.5 and the point (1, 0). Parallel
    ''' lines throw unless allowIdenticalLines is set and the lines coincide.
    ''' </summary>
    Public Function Intersect(ByVal other As Line, Optional ByVal withinDirectionVectorsLength As Boolean = False, Optional ByVal ignoreEndPoints As Boolean = False, Optional ignoreEndPointsOther As Boolean = False, Optional allowIdenticalLines As Boolean = False, Optional ByRef out_intersectionParameter As Double? = Nothing, Optional ByRef out_intersectionParameterOther As Double? = Nothing, Optional ByRef out_linesParallel As Boolean = False, Optional ByRef out_endPointParameterIfIdentical As Double? = Nothing) As Point
        ' Tolerance for snapping parameters to 0 or 1 and for the range and end-point tests; the
        ' parallel test below uses exact zero instead.
        Dim eps =0.000001

        Dim intersectionParam As Double
        Dim intersectionParamOther As Double
        Dim intersectionPoint As New Point
		out_intersectionParameter = Nothing
		out_intersectionParameterOther = Nothing
		out_linesParallel = False
		out_endPointParameterIfIdentical = Nothing


		' The test is exact, so nearly parallel lines take the general formula and can yield very
		' large parameters.
		If other.dx * dy - dx * other.dy = 0 Then
			out_linesParallel = True
			If allowIdenticalLines = False Then
				Throw New InvalidOperationException("lines are parallel")
			End If
			Dim intersectionParam2 = Double.PositiveInfinity
			Dim intersectionParam3 = Double.PositiveInfinity
			Dim intersectionParam4 = Double.PositiveInfinity
			Dim intersectionParam5 = Double.PositiveInfinity

			'klappt nicht bei endpoint-endpoint
			Dim l1A = -dy
			Dim l1B = dx
			' A, B and C are chosen so that A*x + B*y + C = 0 for every point on the line, which
			' lets the ratio tests compare the two lines.
			Dim l1C = StartPointX * dy - StartPointY * dx

			Dim l2A = -other.dy
			Dim l2B = other.dx
			Dim l2C = other.StartPointX * other.dy - other.StartPointY * other.dx

			Dim identical1 As Boolean
			' Lines count as identical when the ratios of A, B and C agree to 6 decimals; a ratio
			' with a zero denominator is skipped and counts as agreeing, except that a line through
			' the origin (C = 0) matches only another such line.
			If Not l2A = 0 And Not l2B = 0 Then
				identical1 = (Math.Round(l1A / l2A, 6) = Math.Round(l1B / l2B, 6))
			Else
				identical1 = True
			End If
			Dim identical2 As Boolean
			If Not l2A = 0 And Not l2C = 0 Then

				identical2 = Math.Round(l1A / l2A, 6) = Math.Round(l1C / l2C, 6)
			Else
				identical2 = ((l2C = 0) = (Math.Round(l1C, 6) = 0))
			End If
			Dim identical3 As Boolean
			If Not l2B = 0 And Not l2C = 0 Then
				identical3 = (Math.Round(l1B / l2B, 6) = Math.Round(l1C / l2C, 6))
			Else
				identical3 = True
			End If
			Dim identical = identical1 And identical2 And identical3


			' Parameters of the other line's start and end along this line, measured on x or on y;
			' positive infinity marks an axis where this direction has no component.
			If Not dx = 0 Then
				intersectionParam2 = (other.StartPointX - StartPointX) / dx
				intersectionParam4 = ((other.StartPointX + other.dx) - StartPointX) / dx
			End If
			If Not dy = 0 Then
				intersectionParam3 = (other.StartPointY - StartPointY) / dy
				intersectionParam5 = ((other.StartPointY + other.dy) - StartPointY) / dy
			End If

			' For coincident lines, t is the other line's start measured along this line, and u is
			' fixed at 0. Example: this line (0, 0) along (4, 0) and the other (1, 0) along (2, 0)
			' leave the y parameters infinite, so t = 0.25 and the end-point parameter is 0.75.
			If identical = True Then
				If Double.IsInfinity(intersectionParam2) Then
					intersectionParam = intersectionParam3
					out_intersectionParameterOther = 0
					If intersectionParam5 <= 1 Then
						out_endPointParameterIfIdentical = intersectionParam5
					End If
				ElseIf Double.IsInfinity(intersectionParam3) Then
					intersectionParam = intersectionParam2
					out_intersectionParameterOther = 0
					If intersectionParam4 <= 1 Then
						out_endPointParameterIfIdentical = intersectionParam4
					End If
				Else
					intersectionParam = intersectionParam2
					out_intersectionParameterOther = 0
					If intersectionParam4 <= 1 Then
						out_endPointParameterIfIdentical = intersectionParam4
					End If
				End If
			Else
				out_intersectionParameter = Nothing
				out_intersectionParameterOther = Nothing
				Throw New InvalidOperationException("lines are parallel and not identical")
			End If
		Else
			intersectionParam = -(other.dx * (StartPointY - other.StartPointY) + other.dy * other.StartPointX - other.dy * StartPointX) / (other.dx * dy - dx * other.dy)
		End If

		out_intersectionParameter = intersectionParam

		' Values within eps of 0 or 1 are snapped to exactly 0 or 1, so callers can compare with
		' equality; the local t keeps its raw value for the tests and the point below.
		If out_intersectionParameter >= -eps And out_intersectionParameter <= eps Then
			out_intersectionParameter = 0
		End If
		' A Nothing parameter makes these comparisons Nothing, which If treats as False, so
		' snapping leaves it unset.
		If out_endPointParameterIfIdentical >= -eps And out_endPointParameterIfIdentical <= eps Then
			out_endPointParameterIfIdentical = 0
		End If

		If out_intersectionParameter >= 1 - eps And out_intersectionParameter <= 1 + eps Then
			out_intersectionParameter = 1
		End If
		If out_endPointParameterIfIdentical >= 1 - eps And out_endPointParameterIfIdentical <= 1 + eps Then
			out_endPointParameterIfIdentical = 1
		End If


		' For parallel lines u stays 0, the other line's start; otherwise u is solved with the
		' same formula, with the roles of the two lines swapped.
		If out_linesParallel Then
			intersectionParamOther = 0
		ElseIf dx * other.dy - other.dx * dy <> 0 Then
			intersectionParamOther = -(dx * (other.StartPointY - StartPointY) + dy * StartPointX - dy * other.StartPointX) / (dx * other.dy - other.dx * dy)
			out_intersectionParameterOther = intersectionParamOther
		Else
			intersectionParamOther = 0
		End If

		' In segment mode both raw t and raw u must lie within [-eps, 1 + eps]; otherwise the
		' outputs are cleared and Nothing is returned.
		If withinDirectionVectorsLength Then
			If (out_intersectionParameter Is Nothing) Then
				out_intersectionParameterOther = Nothing
			Else
				out_intersectionParameterOther = intersectionParamOther
			End If
			If out_intersectionParameterOther >= -eps And out_intersectionParameterOther <= eps Then
				out_intersectionParameterOther = 0
			End If
			If out_intersectionParameterOther >= 1 - eps And out_intersectionParameterOther <= 1 + eps Then
				out_intersectionParameterOther = 1
			End If
			If out_linesParallel Then
				' For coincident lines, an end-point parameter outside [0, 1] with tolerance is
				' dropped, because only the upper bound was checked earlier.
				If (out_endPointParameterIfIdentical >= -eps And out_endPointParameterIfIdentical <= 1 + eps) = False Then
					out_endPointParameterIfIdentical = Nothing
				End If
			End If

			If Not (intersectionParam >= 0 - eps And intersectionParam <= 1 + eps) Or Not (intersectionParamOther >= 0 - eps And intersectionParamOther <= 1 + eps) Then
				out_intersectionParameter = Nothing
				out_intersectionParameterOther = Nothing
				Return Nothing
			End If
		End If


		' These filters apply with or without segment mode and reject hits within eps of parameter
		' 0 or 1, so lines that only touch at an end do not count.
		If ignoreEndPoints AndAlso ((intersectionParam > -eps And intersectionParam < eps) Or (intersectionParam > 1 - eps And intersectionParam < 1 + eps)) Then
			out_intersectionParameter = Nothing
			out_intersectionParameterOther = Nothing
			Return Nothing
		End If
		If ignoreEndPointsOther AndAlso ((intersectionParamOther > -eps And intersectionParamOther < eps) Or (intersectionParamOther > 1 - eps And intersectionParamOther < 1 + eps)) Then
			out_intersectionParameter = Nothing
			out_intersectionParameterOther = Nothing
			Return Nothing
		End If


		' The point is computed from the raw t, not from the snapped out value.
		intersectionPoint.x = StartPointX + (intersectionParam * dx)
		intersectionPoint.y = StartPointY + (intersectionParam * dy)


		Return intersectionPoint

	End Function

	Public Function OffsetLine(ByVal distance As Double) As Line
		' The shallow copy keeps the direction, and only its start point is replaced, shifted by
		' the offset vector.
		Dim offsetCopy = CType(MemberwiseClone(), Line)
		Dim offsetVector As Vector


		'Vectors that are zero have to be treated differently
		If Direction.length = 0 Then
			offsetVector = New Vector(0, 0)
		Else
			offsetVector = offsetCopy.Direction
			offsetVector = offsetVector.normal(True)
			' Scaling by -distance makes the side of the shift follow the sign of distance; a
			' distance of 0 returns an unmoved copy.
			offsetVector = offsetVector.multiply(-distance)
		End If

		offsetCopy.StartPoint = offsetCopy.StartPoint.add(offsetVector)
		Return offsetCopy
	End Function

	Public Overrides Function ToString() As String
		' Produces "startX startY -- endX endY"; for example, start (0, 0) with direction (2, 1)
		' gives "0 0 -- 2 1".
		Return String.Format("{0} {1} -- {2} {3}", StartPoint.x, StartPoint.y, EndPoint.x, EndPoint.y)
	End Function
End Class
End Namespace
